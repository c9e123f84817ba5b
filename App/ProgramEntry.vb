''' <summary>
''' Process entry point that passes the command-line arguments straight to ServiceLauncher.Run.
''' </summary>
Friend Module ProgramEntry

    Friend Sub Main(ByVal args As String())

        ServiceLauncher.Run(args)

    End Sub

End Module
