' Maps requested names to assemblies and loads them on demand once AttachResolver has hooked the
' current AppDomain's ResourceResolve event. The first request builds a lookup table from a
' resource string, and several keys can share one EmbeddedAssembly. A request is answered only if
' a stack walk finds a calling frame from this assembly. Building the table and loading each
' assembly both use double-checked locking, so concurrent requests build the table once and load
' each assembly once.
Imports System.Reflection
Imports System.Threading

Friend Module EmbeddedAssemblyResolver

    Private ReadOnly m_thisAssembly As Assembly = GetType(EmbeddedAssemblyResolver).Assembly
    Private informationAboutAssemblies As Dictionary(Of String, EmbeddedAssembly)

    Friend Sub AttachResolver()
        AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf OnResolveEmbeddedAssemblyRequest
    End Sub

    Private Function OnResolveEmbeddedAssemblyRequest(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        GetListOfEmbeddedAssemblies()

        Dim info As EmbeddedAssembly = Nothing
        If Not informationAboutAssemblies.TryGetValue(args.Name, info) Then Return Nothing
        If Not ShouldAllowAccess() Then Return Nothing
        Return info.Load()

    End Function

    Private Sub GetListOfEmbeddedAssemblies()
        If Not informationAboutAssemblies Is Nothing Then Return

        Dim sync As Object = m_thisAssembly
        Monitor.Enter(sync)

        Try
            ' Checked again under the lock because another thread may have finished building the
            ' table while this one waited.
            If Not informationAboutAssemblies Is Nothing Then Return

            Dim data As String = ResourceStrings.GetString(1691008032)

            ' Entries are split on ':' and each entry on '|'. The first part names the assembly
            ' and every later part is a key for it, so "A|x|y:B|z" maps x and y to one
            ' EmbeddedAssembly for A and z to one for B. A duplicate key makes Add throw, which
            ' leaves the table Nothing so the next request tries again.
            Dim entries As String() = data.Split(":"c)
            Dim list As New Dictionary(Of String, EmbeddedAssembly)(16, StringComparer.Ordinal)

            For Each entry As String In entries
                Dim parts As String() = entry.Split("|"c)
                Dim embedded As New EmbeddedAssembly(parts(0))

                For index As Integer = 1 To parts.Length - 1
                    Dim key As String = parts(index)
                    list.Add(key, embedded)
                Next
            Next

            informationAboutAssemblies = list

        Finally
            Monitor.Exit(sync)
        End Try
    End Sub

    ' Returns False only if we could prove that the call was initiated by some non-trusted code.
    '
    Private Function ShouldAllowAccess() As Boolean
        Try
            Dim frames As StackFrame() = New StackTrace().GetFrames()
            ' Starts at index 2 to skip the frames of this method and
            ' OnResolveEmbeddedAssemblyRequest. Any exception while walking the stack falls back
            ' to allowing.
            For index As Integer = 2 To frames.Length - 1
                Dim frame As StackFrame = frames(index)
                If frame.GetMethod().Module.Assembly Is m_thisAssembly Then
                    Return True
                End If
            Next
            Return False
        Catch
            Return True
        End Try
    End Function

    Private NotInheritable Class EmbeddedAssembly

        Private ReadOnly resourceName As String
        Private loadedAssembly As Assembly

        Friend Sub New(ByVal resourceName As String)
            Me.resourceName = resourceName
        End Sub

        Friend Function Load() As Assembly
            If loadedAssembly Is Nothing Then
                Dim sync As Object = Me
                Monitor.Enter(sync)

                Try
                    If loadedAssembly Is Nothing Then
                        loadedAssembly = System.Reflection.Assembly.Load(Me.resourceName)
                    End If
                Finally
                    Monitor.Exit(sync)
                End Try
            End If

            Return loadedAssembly
        End Function

    End Class

End Module
