Imports Microsoft.Win32
Imports System.Security.Permissions
Imports System.Management
Imports QuataRo.Shared.Components
Imports System.Net.NetworkInformation

''' <summary>
''' Gathers machine identifiers from WMI queries and from the network adapters into one string
''' dictionary, and exposes only Shared members.
''' </summary>
Friend NotInheritable Class HardwareInfo
#Region "Public Methods"
    ''' <summary>
    ''' Runs five WMI queries in turn, each inside its own Try with an empty Catch. A failing query
    ''' only skips the rest of that query's rows, and the later queries still run. A null property
    ''' or a repeated key also skips those rows, because Dictionary.Add throws on an existing key.
    ''' The result can lack any of these five entries.
    ''' </summary>
    Public Shared Function CollectSystemInfo() As Dictionary(Of String, String)
        Dim searcher As ManagementObjectSearcher
        Dim deviceUniqueId As New Dictionary(Of String, String)
        Try
            ' Every query passes the same first argument as the scope and a different second
            ' argument as the query text.
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662469), StringTable.GetString(1658662454))
            For Each wmi_HD As ManagementObject In searcher.Get
                deviceUniqueId.Add(StringTable.GetString(1658662418), wmi_HD(StringTable.GetString(1658662418)).ToString)
            Next
        Catch eg As Exception
        End Try
        Try
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662469), StringTable.GetString(1658662412))
            For Each wmi_HD As ManagementObject In searcher.Get
                deviceUniqueId.Add(StringTable.GetString(1658662625), wmi_HD(StringTable.GetString(1658662614)).ToString)
            Next
        Catch ex As Exception
        End Try
        Try
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662469), StringTable.GetString(1658662593))
            For Each wmi_HD As ManagementObject In searcher.Get
                deviceUniqueId.Add(StringTable.GetString(1658662569), wmi_HD(StringTable.GetString(1658662614)).ToString)
            Next
        Catch throwaway As Exception
        End Try
        Try
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662469), StringTable.GetString(1658662534))
            For Each wmi_HD As ManagementObject In searcher.Get
                deviceUniqueId.Add(StringTable.GetString(1658662755), wmi_HD(StringTable.GetString(1658660229)).ToString)
                ' Exit For keeps only the first returned object, so this key is added once even
                ' when several rows come back.
                Exit For
            Next
        Catch throwaway As Exception
        End Try
        Try
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662469), StringTable.GetString(1658662737))
            For Each wmi_HD As ManagementObject In searcher.Get
                deviceUniqueId.Add(StringTable.GetString(1658662700), wmi_HD(StringTable.GetString(1658662700)).ToString)
            Next
        Catch throwaway As Exception
        End Try
        ' These two calls sit outside any Try. An exception rethrown by GetDiskSerial therefore
        ' reaches the caller, and nothing collected above is returned.
        deviceUniqueId.Add(StringTable.GetString(1658662679), GetDiskSerial())
        deviceUniqueId.Add(StringTable.GetString(1658662681), GetMacAddress())
        Return deviceUniqueId
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Builds the serial from the first row of two queries: the first query's property, then the
    ''' second query's property appended to it. For example, "A" and "B" give "AB". If neither query
    ''' yields a row, it returns Nothing.
    ''' </summary>
    Private Shared Function GetDiskSerial() As String
        Dim searcher As ManagementObjectSearcher
        Dim serialNumber As String = Nothing
        Dim deviceIds As New ArrayList()
        Try
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662659))
            For Each wmi_HD As ManagementObject In searcher.Get
                Dim partitionKey As String = wmi_HD(StringTable.GetString(1658662895)).ToString
                Dim deviceId As String = wmi_HD(StringTable.GetString(1658662867)).ToString
                serialNumber = partitionKey
                Exit For
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Try
            searcher = New ManagementObjectSearcher(StringTable.GetString(1658662863))
            For Each wmi_HD As ManagementObject In searcher.Get
                ' When this property is null, the first part is returned alone. When the first
                ' query gave no row, &= on Nothing yields just this value.
                If wmi_HD(StringTable.GetString(1658662614)) Is Nothing Then Exit For
                serialNumber &= wmi_HD(StringTable.GetString(1658662614)).ToString
                Exit For
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return serialNumber
    End Function
    'MAC Address
    Private Shared Function GetMacAddress() As String
        ' Returns the address of the first adapter, in enumeration order, whose status is Up.
        ' PhysicalAddress.ToString gives bare hex digits with no separators. Returns Nothing when
        ' no adapter is up.
        Dim adapters As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
        For Each adapter As NetworkInterface In adapters
            If adapter.OperationalStatus = OperationalStatus.Up Then
                Return adapter.GetPhysicalAddress.ToString
            End If
        Next
        Return Nothing
    End Function
#End Region
End Class
