Imports System.IO
Imports System.IO.Pipes
Imports System.Threading

Namespace NamedPipes

  ''' <summary>
  ''' Listens on a named pipe and raises MessageReceived with the text of each message written
  ''' to it; Send is the client side.
  ''' </summary>
  Public Class Server

    Public Class Client
    End Class

    Public Event MessageReceived(ByVal client As Client, ByVal message As String)

    Public Property PipeName As String

    Private _thread As Thread
    Private _running As Boolean

    Public Sub Start()
      _running = True
      _thread = New Thread(AddressOf Listen) With {.IsBackground = True}
      _thread.Start()
    End Sub

    Public Sub [Stop]()
      If Not _running Then Return
      _running = False
      ' Wakes the listener blocked in WaitForConnection.
      Try
        Send(PipeName, String.Empty)
      Catch
      End Try
      _thread.Join(2000)
    End Sub

    Private Sub Listen()
      While _running
        Try
          Using pipe As New NamedPipeServerStream(PipeName, PipeDirection.In, 1)
            pipe.WaitForConnection()
            Dim message As String
            Using reader As New StreamReader(pipe)
              message = reader.ReadToEnd()
            End Using
            If _running Then RaiseEvent MessageReceived(New Client(), message)
          End Using
        Catch ex As Exception
          Logger.Exception(ex)
          Thread.Sleep(1000)
        End Try
      End While
    End Sub

    ''' <summary>
    ''' Writes the message to the pipe; throws when no server listens on it.
    ''' </summary>
    Public Shared Sub Send(ByVal pipeName As String, ByVal message As String)
      Using pipe As New NamedPipeClientStream(".", pipeName, PipeDirection.Out)
        pipe.Connect(2000)
        Using writer As New StreamWriter(pipe)
          writer.Write(message)
        End Using
      End Using
    End Sub

  End Class

End Namespace
