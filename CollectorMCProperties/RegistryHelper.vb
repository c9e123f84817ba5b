' Reads and writes string values under one fixed registry subkey, in either the machine-wide or
' the per-user hive, and makes sure a fixed folder exists under the common application data
' directory. Reading never throws; writing lets its errors reach the caller.
Imports System.IO
Imports Microsoft.Win32

Friend Module RegistryHelper

    Public Function ReadRegistryValue(ByVal name As String, ByVal defaultValue As String, ByVal localMachine As Boolean) As String
        Dim root As RegistryKey
        Try
            If localMachine Then
                root = Registry.LocalMachine
            Else
                root = Registry.CurrentUser
            End If
            ' OpenSubKey returns Nothing when the subkey is absent, so GetValue then throws and
            ' the Catch turns a missing subkey into defaultValue.
            Using key As RegistryKey = root.OpenSubKey(ResourceStrings.GetString(1691005773), False)
                Return CStr(key.GetValue(name, defaultValue, RegistryValueOptions.None))
            End Using
        Catch ex As Exception
            Return defaultValue
        End Try
    End Function

    Public Sub WriteRegistryValue(ByVal name As String, ByVal value As String, ByVal localMachine As Boolean)
        Dim root As RegistryKey
        If localMachine Then
            root = Registry.LocalMachine
        Else
            root = Registry.CurrentUser
        End If
        ' CreateSubKey opens the subkey or creates it, so the first write works on a machine where
        ' it does not exist yet.
        Using key As RegistryKey = root.CreateSubKey(ResourceStrings.GetString(1691005773), RegistryKeyPermissionCheck.ReadWriteSubTree)
            key.SetValue(name, value)
        End Using
    End Sub

    Public Function EnsureCommonFolder() As String
        ' CreateDirectory also creates missing parent folders.
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceStrings.GetString(1690997058))
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        Return folder
    End Function

End Module
