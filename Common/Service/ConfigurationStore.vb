' Wraps a LicenseManager that is created at construction, loaded from a license file and then
' queried for its configuration section, expiration date and extra values. LoadFromDisk installs a
' hardware-based machine id provider before reading the file, and SaveToFile redirects the
' registry path that later LoadFromDisk calls follow.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports QuataRo.FlowCollector.Protocols
Imports QuataRo.Shared.Components

Friend NotInheritable Class ConfigurationStore

    Private _licenseManager As LicenseManager
    Private _sourcePath As String

    Public Sub New()
        Me._sourcePath = String.Empty
        Me._licenseManager = New LicenseManager(LicenseManager.Decrypt("DEFAULT_LICENSE_PLACEHOLDER"), False)
    End Sub

    Public Function GetSourcePath() As String
        Return Me._sourcePath
    End Function

    Public Sub Load(ByVal fileName As String, ByVal fromFile As Boolean)
        If fromFile Then
            ' This branch reads the given file directly and, unlike LoadFromDisk, installs no
            ' machine id provider.
            Me._licenseManager.TryLoadLicense(File.ReadAllBytes(fileName))
        Else
            Me.LoadFromDisk(fileName)
        End If
    End Sub

    Public Sub LoadFromDisk(ByVal fileName As String)
        Try
            ' The id concatenates the hex MD5 of each collected system value in the dictionary's
            ' enumeration order, so a change in any value or in that order changes what GetHash
            ' returns.
            Me._licenseManager.MachineIdProvider = Function() As String
                                                       Dim values As Dictionary(Of String, String) = HardwareInfo.CollectSystemInfo()
                                                       Dim hasher As MD5
                                                       Try
                                                           ' Where constructing the CNG implementation throws,
                                                           ' the older MD5CryptoServiceProvider is used
                                                           ' instead.
                                                           hasher = New MD5Cng()
                                                       Catch ex As Exception
                                                           hasher = New MD5CryptoServiceProvider()
                                                       End Try
                                                       Dim sb As StringBuilder = New StringBuilder()
                                                       For Each pair As KeyValuePair(Of String, String) In values
                                                           sb.Append(NetworkConverter.GetHexString(hasher.ComputeHash(Encoding.UTF8.GetBytes(pair.Value))))
                                                       Next
                                                       Return sb.ToString()
                                                   End Function
            ' The LicensePath registry value takes precedence; license.dat in the data folder is
            ' the default when it is absent.
            Dim licensePath As String = RegistryHelper.ReadRegistryValue("LicensePath", Path.Combine(RegistryHelper.GetDataFolder(), "license.dat"), True)
            Me._licenseManager.TryLoadLicense(File.ReadAllBytes(licensePath))
        Catch ex As Exception
            ' Any failure, a missing file included, surfaces as this exception with the cause kept
            ' as InnerException.
            Throw New Exception("License loading failed", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the machine id on every call by invoking the current provider.
    ''' </summary>
    Public Function GetHash() As String
        Return Me._licenseManager.MachineIdProvider.Invoke()
    End Function

    Public Function GetConfigSection() As ConfigSection
        Return Me._licenseManager.Validate()
    End Function

    Public Sub ResetSourcePath(ByVal value As String)
    End Sub

    Public Sub SaveToFile(ByVal data As Byte())
        ' Writes license.new.dat instead of overwriting license.dat, then points LicensePath at it
        ' so the next LoadFromDisk reads the new file.
        Dim licensePath As String = Path.Combine(RegistryHelper.GetDataFolder(), "license.new.dat")
        Logger.Debug(String.Format("Saving license to {0}", licensePath))
        File.WriteAllBytes(licensePath, data)
        RegistryHelper.WriteRegistryValue("LicensePath", licensePath, True)
    End Sub

    Public Function GetValue(ByVal key As String) As String
        Try
            ' Any exception while reading the license or the key yields String.Empty, so callers
            ' cannot tell a failed lookup from an empty value.
            Return Me._licenseManager.GetLicense()._extras(key)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function GetLastUpdate() As Date?
        Return Me._licenseManager.GetExpirationDate()
    End Function

    Public Shared Function GetDefaultFileName() As String
        Return "DEFAULT_LICENSE_PLACEHOLDER"
    End Function

    Public Function GetValues() As ConfigDocument
        Return Me._licenseManager.GetLicense()
    End Function
End Class
