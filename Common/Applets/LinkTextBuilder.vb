Imports System.Text
Imports System.Text.RegularExpressions

Namespace QuataRo.Shared.Components.Helpers

    ''' <summary>
    ''' Fills a LinkLabel from text with links marked as &lt;a href="data"&gt;text&lt;/a&gt;: the
    ''' label shows the plain text and each link carries its data as LinkData.
    ''' </summary>
    Public NotInheritable Class LinkTextBuilder

        Private Shared ReadOnly LinkPattern As New Regex("<a\s+href=""([^""]*)""\s*>(.*?)</a>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Private Sub New()
        End Sub

        Public Shared Sub SetLinkText(ByVal label As LinkLabel, ByVal markup As String)
            Dim text As New StringBuilder
            Dim links As New List(Of LinkLabel.Link)
            Dim last As Integer = 0
            markup = If(markup, String.Empty)
            For Each m As Match In LinkPattern.Matches(markup)
                text.Append(markup, last, m.Index - last)
                links.Add(New LinkLabel.Link(text.Length, m.Groups(2).Length, m.Groups(1).Value))
                text.Append(m.Groups(2).Value)
                last = m.Index + m.Length
            Next
            text.Append(markup.Substring(last))
            label.Links.Clear()
            label.Text = text.ToString()
            label.Links.Clear()
            For Each l As LinkLabel.Link In links
                label.Links.Add(l)
            Next
        End Sub

    End Class

End Namespace
