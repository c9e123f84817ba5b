Imports System.IO

Public Enum LogLevels
  [Default]
  Debug
End Enum

''' <summary>
''' Writes the log of one service id to &lt;folder&gt;\&lt;id&gt;.log; Debug lines only at LogLevels.Debug.
''' </summary>
Public NotInheritable Class Logger

  Private Shared _file As String
  Private Shared _level As LogLevels
  Private Shared ReadOnly _lock As New Object

  Public Shared Sub Configure(ByVal folder As String, ByVal id As String, ByVal level As LogLevels)
    PathHelpers.EnsurePathExists(folder)
    _file = Path.Combine(folder, id & ".log")
    _level = level
  End Sub

  Private Shared Sub Write(ByVal kind As String, ByVal text As String)
    Dim line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}", Date.Now, kind, text)
    Console.WriteLine(line)
    If _file Is Nothing Then Return
    SyncLock _lock
      Try
        File.AppendAllText(_file, line & Environment.NewLine)
      Catch
      End Try
    End SyncLock
  End Sub

  Public Shared Sub Status(ByVal message As String, ByVal ParamArray args As Object())
    Write("STATUS", Format(message, args))
  End Sub

  Public Shared Sub Status(Of T)(ByVal format As String, ByVal a As T)
    Write("STATUS", Logger.Format(format, a))
  End Sub

  Public Shared Sub Info(ByVal message As String)
    Write("INFO", message)
  End Sub

  Public Shared Sub Debug(ByVal message As String, ByVal ParamArray args As Object())
    If _level = LogLevels.Debug Then Write("DEBUG", Format(message, args))
  End Sub

  Public Shared Sub Debug(Of T)(ByVal format As String, ByVal a As T)
    If _level = LogLevels.Debug Then Write("DEBUG", Logger.Format(format, a))
  End Sub

  Public Shared Sub Debug(Of T)(ByVal format As String, ByVal a As T, ByVal b As T)
    If _level = LogLevels.Debug Then Write("DEBUG", Logger.Format(format, a, b))
  End Sub

  Public Shared Sub [Error](ByVal message As String, ByVal ParamArray args As Object())
    Write("ERROR", Format(message, args))
  End Sub

  Public Shared Sub [Error](ByVal message As String, ByVal type As EventLogEntryType)
    Write(type.ToString().ToUpperInvariant(), message)
  End Sub

  Public Shared Sub Exception(ByVal ex As Exception)
    Write("EXCEPTION", ex.ToString())
  End Sub

  Public Shared Sub Exception(ByVal message As String, ByVal ex As Exception)
    Write("EXCEPTION", message & ": " & ex.ToString())
  End Sub

  Public Shared Sub CriticalError(Of T)(ByVal format As String, ByVal a As T, ByVal b As T)
    Write("CRITICAL", Logger.Format(format, a, b))
  End Sub

  ''' <summary>
  ''' Formats with the arguments that fit; text without placeholders gets them appended.
  ''' </summary>
  Private Shared Function Format(ByVal message As String, ByVal ParamArray args As Object()) As String
    If args Is Nothing OrElse args.Length = 0 Then Return message
    If message.Contains("{0") Then
      Try
        Return String.Format(message, args)
      Catch
      End Try
    End If
    Return message & " " & String.Join(" ", args)
  End Function

End Class
