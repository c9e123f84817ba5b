' Reads and writes string values under one fixed subkey in either the machine hive or the
' current-user hive, and provides a data folder under common application data.
Imports Microsoft.Win32

Friend NotInheritable Class RegistryHelper

    Public Shared Function ReadRegistryValue(name As String, defaultValue As String, localMachine As Boolean) As String
        Dim root As RegistryKey
        Try
            If localMachine Then
                root = Registry.LocalMachine
            Else
                root = Registry.CurrentUser
            End If
            Using key As RegistryKey = root.OpenSubKey(StringTable.GetString(1658662969), False)
                ' If the subkey is missing or cannot be opened, the resulting exception is caught
                ' and defaultValue is returned.
                Return CStr(key.GetValue(name, defaultValue, RegistryValueOptions.None))
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Shared Sub WriteRegistryValue(name As String, value As String, localMachine As Boolean)
        Dim root As RegistryKey
        If localMachine Then
            root = Registry.LocalMachine
        Else
            root = Registry.CurrentUser
        End If
        ' CreateSubKey opens the subkey, or creates it if it does not exist, so the first write
        ' succeeds. Errors are passed to the caller.
        Using key As RegistryKey = root.CreateSubKey(StringTable.GetString(1658662969), RegistryKeyPermissionCheck.ReadWriteSubTree)
            key.SetValue(name, value)
        End Using
    End Sub

    Public Shared Function GetDataFolder() As String
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.GetString(1658662918))
        If Not IO.Directory.Exists(folder) Then
            ' The folder is created only when it is absent, and the path is returned in either
            ' case.
            IO.Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function

End Class
