Imports System.IO
Imports System.Xml.Serialization

Namespace SerializeExtensions

  ''' <summary>
  ''' XmlSerializer helpers; the default instance is returned where there is nothing to read.
  ''' </summary>
  Public NotInheritable Class Serializer

    Public Shared Function ToXML(Of T)(ByVal value As T) As String
      Using writer As New StringWriter()
        Dim xs As New XmlSerializer(GetType(T))
        xs.Serialize(writer, value)
        Return writer.ToString()
      End Using
    End Function

    Public Shared Function FromXML(Of T)(ByVal defaultValue As T, ByVal xml As String) As T
      If String.IsNullOrEmpty(xml) Then Return defaultValue
      Using reader As New StringReader(xml)
        Dim xs As New XmlSerializer(GetType(T))
        Return CType(xs.Deserialize(reader), T)
      End Using
    End Function

    ''' <summary>
    ''' Throws when the file is missing or can't be read.
    ''' </summary>
    Public Shared Function FromXMLFile(Of T)(ByVal defaultValue As T, ByVal fileName As String) As T
      Return FromXML(Of T)(defaultValue, File.ReadAllText(fileName))
    End Function

    ''' <summary>
    ''' Returns False when the file can't be written.
    ''' </summary>
    Public Shared Function ToXMLFile(Of T)(ByVal value As T, ByVal fileName As String) As Boolean
      Try
        Using writer As New StreamWriter(fileName)
          Dim xs As New XmlSerializer(GetType(T))
          xs.Serialize(writer, value)
        End Using
        Return True
      Catch
        Return False
      End Try
    End Function

  End Class

End Namespace
