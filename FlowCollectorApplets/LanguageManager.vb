Imports System.Globalization
Imports System.Threading

Namespace Global.QuataRo.Dialogs.Shared

    ''' <summary>Switches the user interface language of the dialogs.</summary>
    Public NotInheritable Class LanguageManager

        Private Shared ReadOnly _instance As New LanguageManager

        Public Shared Function lm() As LanguageManager
            Return _instance
        End Function

        ''' <summary>Takes a culture's name or its English name, e.g. "English (United Kingdom)".</summary>
        Public Sub ChangeUICulture(ByVal language As String)
            Dim culture = CultureInfo.GetCultures(CultureTypes.AllCultures).FirstOrDefault(
                Function(c) String.Equals(c.Name, language, StringComparison.OrdinalIgnoreCase) OrElse
                            String.Equals(c.EnglishName, language, StringComparison.OrdinalIgnoreCase))
            If culture IsNot Nothing Then Thread.CurrentThread.CurrentUICulture = culture
        End Sub

    End Class

End Namespace
