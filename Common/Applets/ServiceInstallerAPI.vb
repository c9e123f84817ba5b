Imports System.ServiceProcess
Imports System.Text

Namespace QuataRo.Shared.Components

    ''' <summary>
    ''' Installs and drives services through the service control manager's command line, `sc`
    ''' (sc.exe on Windows; on other machines the stand-in in stubs/sc must be on PATH).
    ''' </summary>
    Public NotInheritable Class ServiceInstallerAPI

        Private Sub New()
        End Sub

        ''' <summary>Runs sc with the arguments; returns its exit code and output.</summary>
        Private Shared Function Sc(ByRef output As String, ByVal ParamArray args As String()) As Integer
            Dim psi As New ProcessStartInfo("sc", String.Join(" ", args.Select(AddressOf Quote))) With {
                .UseShellExecute = False, .CreateNoWindow = True,
                .RedirectStandardOutput = True, .RedirectStandardError = True}
            Using p As Process = Process.Start(psi)
                Dim errTask = p.StandardError.ReadToEndAsync()
                output = p.StandardOutput.ReadToEnd() & errTask.Result
                p.WaitForExit()
                Return p.ExitCode
            End Using
        End Function

        Private Shared Function Quote(ByVal arg As String) As String
            If arg.Length > 0 AndAlso arg.IndexOfAny({" "c, """"c, ControlChars.Tab}) < 0 Then Return arg
            Return """" & arg.Replace("\""", "\\""").Replace("""", "\""") & """"
        End Function

        ''' <summary>The value after "KEY :" in sc's output, or Nothing.</summary>
        Private Shared Function Field(ByVal output As String, ByVal key As String) As String
            For Each line As String In output.Split({ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.RemoveEmptyEntries)
                Dim parts = line.Split(New Char() {":"c}, 2)
                If parts.Length = 2 AndAlso parts(0).Trim() = key Then Return parts(1).Trim()
            Next
            Return Nothing
        End Function

        ''' <summary>The service's state, or -1 when no such service is installed.</summary>
        Public Shared Function ServiceStatus(ByVal name As String) As ServiceControllerStatus
            Dim output As String = Nothing
            If String.IsNullOrEmpty(name) OrElse Sc(output, "query", name) <> 0 Then Return CType(-1, ServiceControllerStatus)
            Dim state As String = Field(output, "STATE")
            If state Is Nothing Then Return CType(-1, ServiceControllerStatus)
            Return CType(CInt(state.Split(" "c)(0)), ServiceControllerStatus)
        End Function

        Public Shared Function IsServiceInstalled(ByVal name As String) As Boolean
            Return ServiceStatus(name) <> CType(-1, ServiceControllerStatus)
        End Function

        Public Shared Function IsServiceRunning(ByVal name As String) As Boolean
            Return ServiceStatus(name) = ServiceControllerStatus.Running
        End Function

        ''' <summary>Starts the service; throws with sc's message when it can't be started.</summary>
        Public Shared Sub StartService(ByVal name As String)
            Dim output As String = Nothing
            If Sc(output, "start", name) <> 0 Then Throw New InvalidOperationException(output.Trim())
        End Sub

        Public Shared Sub StopService(ByVal name As String)
            Dim output As String = Nothing
            Sc(output, "stop", name)
        End Sub

        Public Shared Function InstallService(ByVal binPath As String, ByVal name As String, ByVal displayName As String,
                                              ByVal description As String, ByVal user As String, ByVal password As String) As Boolean
            Dim output As String = Nothing
            Dim args As New List(Of String) From {"create", name, "binPath=", binPath, "DisplayName=", If(displayName, name)}
            If Not String.IsNullOrEmpty(user) Then args.AddRange({"obj=", user, "password=", If(password, String.Empty)})
            If Sc(output, args.ToArray()) <> 0 Then Return False
            If Not String.IsNullOrEmpty(description) Then Sc(output, "description", name, description)
            Return True
        End Function

        Public Shared Function UnInstallService(ByVal name As String) As Boolean
            Dim output As String = Nothing
            Return Sc(output, "delete", name) = 0
        End Function

        ''' <summary>The account the service logs on as, or an empty string.</summary>
        Public Shared Function GetServiceUsername(ByVal name As String) As String
            Dim output As String = Nothing
            If Sc(output, "qc", name) <> 0 Then Return String.Empty
            Return If(Field(output, "SERVICE_START_NAME"), String.Empty)
        End Function

        ''' <summary>
        ''' Sends the control code to the service's pipe (named as the service); nothing happens
        ''' when no service listens there.
        ''' </summary>
        Public Shared Sub ServiceSendSignal(ByVal name As String, ByVal code As Integer)
            Try
                NamedPipes.Server.Send(name, code.ToString())
            Catch ex As Exception When TypeOf ex Is System.TimeoutException OrElse TypeOf ex Is IO.IOException
            End Try
        End Sub

    End Class

End Namespace
