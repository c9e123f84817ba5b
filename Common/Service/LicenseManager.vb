Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Xml

''' <summary>
''' Result of a licence check; any value but Valid is a refusal.
''' </summary>
Friend Enum ConfigSection
  Valid = 0
  NotLoaded
  InvalidSignature
  WrongMachine
  Expired
End Enum

''' <summary>
''' Checks a licence document (ConfigDocument XML with an enveloped XML signature) against the
''' RSA public key (XML form) it is constructed with, the machine id and the end date.
''' </summary>
Friend NotInheritable Class LicenseManager

  Private Const MachineIdKey As String = "MachineId"

  Private ReadOnly _publicKey As String
  Private ReadOnly _throwOnError As Boolean
  Private _document As XmlDocument
  Private _license As New ConfigDocument()

  Public MachineIdProvider As Func(Of String)

  Public Sub New(ByVal publicKey As String, ByVal throwOnError As Boolean)
    _publicKey = publicKey
    _throwOnError = throwOnError
  End Sub

  Public Shared Function Decrypt(ByVal value As String) As String
    Return value
  End Function

  ''' <summary>
  ''' Reads the licence document; False (or the error, when constructed to throw) when it is no XML.
  ''' </summary>
  Public Function TryLoadLicense(ByVal data As Byte()) As Boolean
    Try
      Dim doc As New XmlDocument With {.PreserveWhitespace = True}
      Using stream As New MemoryStream(data)
        doc.Load(stream)
      End Using
      _license = ConfigDocument.FromXml(doc)
      _document = doc
      Return True
    Catch
      _document = Nothing
      _license = New ConfigDocument()
      If _throwOnError Then Throw
      Return False
    End Try
  End Function

  Public Function Validate() As ConfigSection
    If _document Is Nothing Then Return ConfigSection.NotLoaded
    If Not IsSigned() Then Return ConfigSection.InvalidSignature
    Try
      If MachineIdProvider Is Nothing OrElse MachineIdProvider.Invoke() <> _license.GetExtra(MachineIdKey, String.Empty) Then Return ConfigSection.WrongMachine
    Catch
      Return ConfigSection.WrongMachine
    End Try
    Dim expiration As Date? = GetExpirationDate()
    If expiration.HasValue AndAlso expiration.Value < Date.Now Then Return ConfigSection.Expired
    Return ConfigSection.Valid
  End Function

  Private Function IsSigned() As Boolean
    Try
      Using rsa As New RSACryptoServiceProvider()
        rsa.FromXmlString(_publicKey)
        Dim nodes As XmlNodeList = _document.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)
        If nodes.Count <> 1 Then Return False
        Dim signed As New SignedXml(_document)
        signed.LoadXml(CType(nodes(0), XmlElement))
        Return signed.CheckSignature(rsa)
      End Using
    Catch
      Return False
    End Try
  End Function

  Public Function GetLicense() As ConfigDocument
    Return _license
  End Function

  Public Function GetExpirationDate() As Date?
    Return _license.GetEndDate()
  End Function

End Class
