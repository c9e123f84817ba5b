' Converts SQL Server connection strings between an ADO-style form and a SqlClient form. AdoToNet
' breaks the input into a case-insensitive key/value dictionary through
' ConnectionStringAsDictionary. It then rebuilds the string from resource-supplied fragments,
' using one of two layouts depending on whether one resource-named key holds a non-empty value.
' NetToAdo goes the other way. It normalises the input with SqlConnectionStringBuilder, then adds
' a driver-specific prefix and applies chained text replacements. Every key and text fragment
' comes from StringResources, so the exact output depends on those entries.
Imports System.Data.SqlClient

Public Class ConnectionStringConverter
    Public Enum enumDatabaseDriver
        SQLOLEDB
        SQLNCLI
        SQLODBC
    End Enum


    ''' <summary>
    ''' Splits on semicolons and cuts each item at the first occurrence of a resource-supplied
    ''' separator, taking the value from the character after it. For example, a separator at index 3
    ''' gives a key of characters 0 to 2 and a value from index 4 on. Any exception, such as from a
    ''' null input, is swallowed, and whatever was collected so far is returned.
    ''' </summary>
    Private Shared Function ConnectionStringAsDictionary(ByVal connectionstring As String) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        Dim pos As Integer
        Dim item As String
        Dim ss() As String
        Dim i As Integer

        Try
            'Application: XL.Connection Details.String = Provider=SQLNCLI;Trusted_Connection=yes;Initial Catalog=master;InitialFileName=master;Data Source=.;
            'direct SQLCN=Provider=SQLNCLI;Trusted_Connection=yes;Initial Catalog=master;Data Source=.;
            ss = connectionstring.Split(";"c)
            For i = 0 To ss.Length - 1
                item = ss(i)
                pos = item.IndexOf(StringResources.GetString(-343955976))
                ' pos > 0 skips items with no separator (pos = -1) and items with an empty key
                ' (pos = 0).
                If item.Trim().Length > 0 AndAlso pos > 0 Then
                    ' A repeated key, case ignored, takes the later value.
                    dict(item.Substring(0, pos)) = item.Substring(pos + 1)
                End If
            Next
        Catch
        End Try
        Return dict
    End Function

    Public Shared Function AdoToNet(ByVal ConnectionString As String) As String
        Dim dict As Dictionary(Of String, String) = ConnectionStringAsDictionary(ConnectionString)
        Dim connecctioname As String
        Dim user As String
        Dim pasword As String
        Dim integratedsecurity As String
        Dim db As String
        Dim namefilemdf As String
        ' Picks the layout. When this key is missing or empty, the first layout is built from five
        ' keys read by index. Otherwise the second layout copies six keys through TryGetValue.
        If dict.ContainsKey(StringResources.GetString(-343955984)) = False OrElse dict(StringResources.GetString(-343955984)).Length = 0 Then

            ' Keys read by index here that the string lacks count as empty, as in the branch below.
            For Each key As Integer In {-343956201, -343956164, -343956142, -343955731, -343955961}
                If Not dict.ContainsKey(StringResources.GetString(key)) Then dict(StringResources.GetString(key)) = String.Empty
            Next
            Dim ret As String = StringResources.GetString(-343956218) & dict(StringResources.GetString(-343956201)) & StringResources.GetString(-343956179) & dict(StringResources.GetString(-343956164)) & StringResources.GetString(-343956150) & dict(StringResources.GetString(-343956142)) & StringResources.GetString(-343956125)


            ' When this key is absent or equals one resource value, the fragment appended depends
            ' on whether the first key's value is empty. Any other value appends the same fragment
            ' as the empty case.
            If dict.ContainsKey(StringResources.GetString(-343956101)) = False OrElse _
            dict(StringResources.GetString(-343956101)) = StringResources.GetString(-343955838) Then
                If dict(StringResources.GetString(-343956201)) = String.Empty Then
                    ret &= StringResources.GetString(-343955815)
                Else

                    ret &= StringResources.GetString(-343955783)
                End If
            Else
                ret &= StringResources.GetString(-343955815)
            End If
            ret &= StringResources.GetString(-343955752) & dict(StringResources.GetString(-343955731)) & StringResources.GetString(-343955720) & dict(StringResources.GetString(-343955961)) & StringResources.GetString(-343956125)

            Return ret
        Else

            connecctioname = String.Empty
            user = String.Empty
            pasword = String.Empty
            integratedsecurity = String.Empty
            db = String.Empty
            namefilemdf = String.Empty

            ' On a missing key, TryGetValue resets the variable to Nothing. Concatenating Nothing
            ' adds no text, so absent keys contribute nothing, just like the empty defaults.
            dict.TryGetValue(StringResources.GetString(-343955928), connecctioname)
            dict.TryGetValue(StringResources.GetString(-343955910), user)
            dict.TryGetValue(StringResources.GetString(-343955893), pasword)
            dict.TryGetValue(StringResources.GetString(-343955875), integratedsecurity)
            dict.TryGetValue(StringResources.GetString(-343955984), db)
            dict.TryGetValue(StringResources.GetString(-343955845), namefilemdf)

            Return StringResources.GetString(-343956218) & connecctioname & StringResources.GetString(-343956179) & user & StringResources.GetString(-343956150) & pasword & StringResources.GetString(-343955572) & integratedsecurity & StringResources.GetString(-343955544) & db & StringResources.GetString(-343955720) & namefilemdf & StringResources.GetString(-343956125)
        End If

    End Function

    ''' <summary>
    ''' The builder parses the input and re-emits it in its own normalised text, which is the text
    ''' the Replace calls below match against. Malformed input makes the constructor throw, and
    ''' nothing here catches it.
    ''' </summary>
    Public Shared Function NetToAdo(ByVal ConnectionString As String, Optional ByVal Driver As enumDatabaseDriver = enumDatabaseDriver.SQLODBC) As String


        Dim csb As New SqlConnectionStringBuilder(ConnectionString)
        csb.AsynchronousProcessing = False

        ' SQLOLEDB and SQLNCLI apply the same replacements and differ only in their prefix. Every
        ' other value, including the default SQLODBC, takes the last branch. The Replace calls run
        ' left to right, so a later call can match text produced by an earlier one.
        If Driver = enumDatabaseDriver.SQLOLEDB Then
            Return StringResources.GetString(-343955524) & csb.ConnectionString.Replace(StringResources.GetString(-343955493), String.Empty).Replace(StringResources.GetString(-343955457), StringResources.GetString(-343955688)).Replace(StringResources.GetString(-343955655), String.Empty)
        ElseIf Driver = enumDatabaseDriver.SQLNCLI Then
            Return StringResources.GetString(-343955623) & csb.ConnectionString.Replace(StringResources.GetString(-343955493), String.Empty).Replace(StringResources.GetString(-343955457), StringResources.GetString(-343955688)).Replace(StringResources.GetString(-343955655), String.Empty)
        Else
            Return StringResources.GetString(-343955615) & csb.ConnectionString.Replace(StringResources.GetString(-343955752), StringResources.GetString(-343955320)).Replace(StringResources.GetString(-343956218), StringResources.GetString(-343955302)).Replace(StringResources.GetString(-343955305), StringResources.GetString(-343955289)).Replace(StringResources.GetString(-343955268), StringResources.GetString(-343955260)).Replace(StringResources.GetString(-343955247), StringResources.GetString(-343955206)).Replace(StringResources.GetString(-343955493), String.Empty).Replace(StringResources.GetString(-343955457), String.Empty).Replace(StringResources.GetString(-343955655), String.Empty)
        End If

    End Function

End Class
