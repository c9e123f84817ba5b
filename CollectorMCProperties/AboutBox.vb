Imports System.Reflection

Partial Friend NotInheritable Class AboutBox
    Inherits Form

    Private Sub AboutBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = AssemblyTitle()
        lblProductVersion.Text = AssemblyProduct() & " " & AssemblyVersion()
        lblCopyright.Text = AssemblyCopyright()
        lblCompanyName.Text = AssemblyCompany()
        textBoxDescription.Text = AssemblyDescription()
    End Sub

    ''' <summary>
    ''' The fallback takes the file name from CodeBase, a URI. For example, "App.exe" gives "App".
    ''' </summary>
    Public Function AssemblyTitle() As String
        ' Get all Title attributes on this assembly
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyTitleAttribute), False)
        ' If there is at least one Title attribute
        If attributes.Length > 0 Then
            ' Select the first one
            Dim titleAttribute As AssemblyTitleAttribute = CType(attributes(0), AssemblyTitleAttribute)
            ' If it is not an empty string, return it
            If titleAttribute.Title <> String.Empty Then
                Return titleAttribute.Title
            End If
        End If
        ' If there was no Title attribute, or if the Title attribute was the empty string, return the .exe name
        Return System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
    End Function

    ''' <summary>
    ''' This is the version from the assembly name, which can differ from the file version.
    ''' </summary>
    Public Function AssemblyVersion() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Function

    ''' <summary>
    ''' This uses only the first attribute found. Unlike AssemblyTitle it has no fallback, so an
    ''' empty attribute value is returned as is. AssemblyProduct, AssemblyCopyright and
    ''' AssemblyCompany follow the same rules.
    ''' </summary>
    Public Function AssemblyDescription() As String
        ' Get all Description attributes on this assembly
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False)
        ' If there aren't any Description attributes, return an empty string
        If attributes.Length = 0 Then
            Return String.Empty
        End If
        ' If there is a Description attribute, return its value
        Return (CType(attributes(0), AssemblyDescriptionAttribute)).Description
    End Function

    Public Function AssemblyProduct() As String
        ' Get all Product attributes on this assembly
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyProductAttribute), False)
        ' If there aren't any Product attributes, return an empty string
        If attributes.Length = 0 Then
            Return String.Empty
        End If
        ' If there is a Product attribute, return its value
        Return (CType(attributes(0), AssemblyProductAttribute)).Product
    End Function

    Public Function AssemblyCopyright() As String
        ' Get all Copyright attributes on this assembly
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyCopyrightAttribute), False)
        ' If there aren't any Copyright attributes, return an empty string
        If attributes.Length = 0 Then
            Return String.Empty
        End If
        ' If there is a Copyright attribute, return its value
        Return (CType(attributes(0), AssemblyCopyrightAttribute)).Copyright
    End Function

    Public Function AssemblyCompany() As String
        ' Get all Company attributes on this assembly
        Dim attributes() As Object = System.Reflection.Assembly.GetExecutingAssembly().GetCustomAttributes(GetType(AssemblyCompanyAttribute), False)
        ' If there aren't any Company attributes, return an empty string
        If attributes.Length = 0 Then
            Return String.Empty
        End If
        ' If there is a Company attribute, return its value
        Return (CType(attributes(0), AssemblyCompanyAttribute)).Company
    End Function

End Class
