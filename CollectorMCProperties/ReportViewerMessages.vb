' Supplies the ReportViewer control's toolbar, menu, prompt and parameter-area strings by
' implementing IReportViewerMessages, with every property getter forwarding to a numbered accessor
' on Messages. The class holds no fields and caches nothing, so each read calls Messages again and
' returns whatever it gives at that moment. Several properties share one accessor, so changing
' that message changes all of them together, while other button and menu pairs draw on separate
' numbers and can differ. The numbers do not follow the order of the properties, so match them by
' property name, not by position.
Imports Microsoft.Reporting.WinForms

''' <summary>
''' Sealed and Friend, with no fields, so any number of instances behave identically and one can be
''' shared.
''' </summary>
Friend NotInheritable Class ReportViewerMessages
    Implements IReportViewerMessages

    ''' <summary>
    ''' The Back tooltip and the Back menu text use different accessors, 03 here and 02 below, so
    ''' they can be worded differently.
    ''' </summary>
    Public ReadOnly Property BackButtonToolTip() As String Implements IReportViewerMessages.BackButtonToolTip
        Get
            Return Messages.GetMessage03()
        End Get
    End Property

    Public ReadOnly Property BackMenuItemText() As String Implements IReportViewerMessages.BackMenuItemText
        Get
            Return Messages.GetMessage02()
        End Get
    End Property

    Public ReadOnly Property ChangeCredentialsText() As String Implements IReportViewerMessages.ChangeCredentialsText
        Get
            Return Messages.GetMessage04()
        End Get
    End Property

    Public ReadOnly Property CurrentPageTextBoxToolTip() As String Implements IReportViewerMessages.CurrentPageTextBoxToolTip
        Get
            Return Messages.GetMessage06()
        End Get
    End Property

    ''' <summary>
    ''' Shares GetMessage07 with DocumentMapMenuItemText, so the button tooltip and the menu item
    ''' always show the same text.
    ''' </summary>
    Public ReadOnly Property DocumentMapButtonToolTip() As String Implements IReportViewerMessages.DocumentMapButtonToolTip
        Get
            Return Messages.GetMessage07()
        End Get
    End Property

    Public ReadOnly Property DocumentMapMenuItemText() As String Implements IReportViewerMessages.DocumentMapMenuItemText
        Get
            Return Messages.GetMessage07()
        End Get
    End Property

    ''' <summary>
    ''' The Export tooltip reads GetMessage09, while the Export menu text reads GetMessage08.
    ''' </summary>
    Public ReadOnly Property ExportButtonToolTip() As String Implements IReportViewerMessages.ExportButtonToolTip
        Get
            Return Messages.GetMessage09()
        End Get
    End Property

    Public ReadOnly Property ExportMenuItemText() As String Implements IReportViewerMessages.ExportMenuItemText
        Get
            Return Messages.GetMessage08()
        End Get
    End Property

    ''' <summary>
    ''' FalseValueText and TrueValueText, GetMessage10 and GetMessage36, label the two choices the
    ''' viewer offers for a Boolean report parameter.
    ''' </summary>
    Public ReadOnly Property FalseValueText() As String Implements IReportViewerMessages.FalseValueText
        Get
            Return Messages.GetMessage10()
        End Get
    End Property

    ''' <summary>
    ''' The Find button caption and the Find tooltip both come from GetMessage11.
    ''' </summary>
    Public ReadOnly Property FindButtonText() As String Implements IReportViewerMessages.FindButtonText
        Get
            Return Messages.GetMessage11()
        End Get
    End Property

    Public ReadOnly Property FindButtonToolTip() As String Implements IReportViewerMessages.FindButtonToolTip
        Get
            Return Messages.GetMessage11()
        End Get
    End Property

    ''' <summary>
    ''' Find Next differs: its caption comes from GetMessage16, but its tooltip comes from
    ''' GetMessage12.
    ''' </summary>
    Public ReadOnly Property FindNextButtonText() As String Implements IReportViewerMessages.FindNextButtonText
        Get
            Return Messages.GetMessage16()
        End Get
    End Property

    Public ReadOnly Property FindNextButtonToolTip() As String Implements IReportViewerMessages.FindNextButtonToolTip
        Get
            Return Messages.GetMessage12()
        End Get
    End Property

    Public ReadOnly Property FirstPageButtonToolTip() As String Implements IReportViewerMessages.FirstPageButtonToolTip
        Get
            Return Messages.GetMessage13()
        End Get
    End Property

    Public ReadOnly Property LastPageButtonToolTip() As String Implements IReportViewerMessages.LastPageButtonToolTip
        Get
            Return Messages.GetMessage14()
        End Get
    End Property

    ''' <summary>
    ''' Each page navigation tooltip has its own accessor: first 13, previous 24, next 17, last 14.
    ''' </summary>
    Public ReadOnly Property NextPageButtonToolTip() As String Implements IReportViewerMessages.NextPageButtonToolTip
        Get
            Return Messages.GetMessage17()
        End Get
    End Property

    Public ReadOnly Property NoMoreMatches() As String Implements IReportViewerMessages.NoMoreMatches
        Get
            Return Messages.GetMessage18()
        End Get
    End Property

    ''' <summary>
    ''' NullCheckBoxText, NullCheckBoxToolTip and NullValueText all return GetMessage19, so a
    ''' parameter's null option shows the same text in all three places.
    ''' </summary>
    Public ReadOnly Property NullCheckBoxText() As String Implements IReportViewerMessages.NullCheckBoxText
        Get
            Return Messages.GetMessage19()
        End Get
    End Property

    Public ReadOnly Property NullCheckBoxToolTip() As String Implements IReportViewerMessages.NullCheckBoxToolTip
        Get
            Return Messages.GetMessage19()
        End Get
    End Property

    Public ReadOnly Property NullValueText() As String Implements IReportViewerMessages.NullValueText
        Get
            Return Messages.GetMessage19()
        End Get
    End Property

    ''' <summary>
    ''' PageOf is the connecting text the viewer places between the current page number and the
    ''' total page count.
    ''' </summary>
    Public ReadOnly Property PageOf() As String Implements IReportViewerMessages.PageOf
        Get
            Return Messages.GetMessage20()
        End Get
    End Property

    ''' <summary>
    ''' Both page-setup strings come from GetMessage21.
    ''' </summary>
    Public ReadOnly Property PageSetupButtonToolTip() As String Implements IReportViewerMessages.PageSetupButtonToolTip
        Get
            Return Messages.GetMessage21()
        End Get
    End Property

    Public ReadOnly Property PageSetupMenuItemText() As String Implements IReportViewerMessages.PageSetupMenuItemText
        Get
            Return Messages.GetMessage21()
        End Get
    End Property

    ''' <summary>
    ''' The parameter area toggle is the only property that uses GetMessage05.
    ''' </summary>
    Public ReadOnly Property ParameterAreaButtonToolTip() As String Implements IReportViewerMessages.ParameterAreaButtonToolTip
        Get
            Return Messages.GetMessage05()
        End Get
    End Property

    ''' <summary>
    ''' PasswordPrompt and UserNamePrompt, GetMessage23 and GetMessage37, label the credential
    ''' fields the viewer shows when a report data source asks for them.
    ''' </summary>
    Public ReadOnly Property PasswordPrompt() As String Implements IReportViewerMessages.PasswordPrompt
        Get
            Return Messages.GetMessage23()
        End Get
    End Property

    Public ReadOnly Property PreviousPageButtonToolTip() As String Implements IReportViewerMessages.PreviousPageButtonToolTip
        Get
            Return Messages.GetMessage24()
        End Get
    End Property

    ''' <summary>
    ''' The Print tooltip and Print menu text use GetMessage27 and GetMessage25, whereas both
    ''' print-layout strings share GetMessage26.
    ''' </summary>
    Public ReadOnly Property PrintButtonToolTip() As String Implements IReportViewerMessages.PrintButtonToolTip
        Get
            Return Messages.GetMessage27()
        End Get
    End Property

    Public ReadOnly Property PrintLayoutButtonToolTip() As String Implements IReportViewerMessages.PrintLayoutButtonToolTip
        Get
            Return Messages.GetMessage26()
        End Get
    End Property

    Public ReadOnly Property PrintLayoutMenuItemText() As String Implements IReportViewerMessages.PrintLayoutMenuItemText
        Get
            Return Messages.GetMessage26()
        End Get
    End Property

    Public ReadOnly Property PrintMenuItemText() As String Implements IReportViewerMessages.PrintMenuItemText
        Get
            Return Messages.GetMessage25()
        End Get
    End Property

    ''' <summary>
    ''' ProgressText is the text the viewer shows while the report is being processed.
    ''' </summary>
    Public ReadOnly Property ProgressText() As String Implements IReportViewerMessages.ProgressText
        Get
            Return Messages.GetMessage15()
        End Get
    End Property

    ''' <summary>
    ''' The Refresh tooltip and the Refresh menu text are one string, GetMessage28.
    ''' </summary>
    Public ReadOnly Property RefreshButtonToolTip() As String Implements IReportViewerMessages.RefreshButtonToolTip
        Get
            Return Messages.GetMessage28()
        End Get
    End Property

    Public ReadOnly Property RefreshMenuItemText() As String Implements IReportViewerMessages.RefreshMenuItemText
        Get
            Return Messages.GetMessage28()
        End Get
    End Property

    Public ReadOnly Property SearchTextBoxToolTip() As String Implements IReportViewerMessages.SearchTextBoxToolTip
        Get
            Return Messages.GetMessage29()
        End Get
    End Property

    ''' <summary>
    ''' SelectAValue and SelectAll, GetMessage31 and GetMessage30, feed the parameter drop-down
    ''' lists.
    ''' </summary>
    Public ReadOnly Property SelectAValue() As String Implements IReportViewerMessages.SelectAValue
        Get
            Return Messages.GetMessage31()
        End Get
    End Property

    Public ReadOnly Property SelectAll() As String Implements IReportViewerMessages.SelectAll
        Get
            Return Messages.GetMessage30()
        End Get
    End Property

    ''' <summary>
    ''' The Stop tooltip and the Stop menu text are separate strings, GetMessage33 and GetMessage32.
    ''' </summary>
    Public ReadOnly Property StopButtonToolTip() As String Implements IReportViewerMessages.StopButtonToolTip
        Get
            Return Messages.GetMessage33()
        End Get
    End Property

    Public ReadOnly Property StopMenuItemText() As String Implements IReportViewerMessages.StopMenuItemText
        Get
            Return Messages.GetMessage32()
        End Get
    End Property

    ''' <summary>
    ''' TextNotFound and NoMoreMatches, GetMessage34 and GetMessage18, are the two search outcomes
    ''' reported after Find and Find Next.
    ''' </summary>
    Public ReadOnly Property TextNotFound() As String Implements IReportViewerMessages.TextNotFound
        Get
            Return Messages.GetMessage34()
        End Get
    End Property

    ''' <summary>
    ''' TotalPagesToolTip, GetMessage35, and CurrentPageTextBoxToolTip, GetMessage06, describe the
    ''' two numbers shown in the page box.
    ''' </summary>
    Public ReadOnly Property TotalPagesToolTip() As String Implements IReportViewerMessages.TotalPagesToolTip
        Get
            Return Messages.GetMessage35()
        End Get
    End Property

    Public ReadOnly Property TrueValueText() As String Implements IReportViewerMessages.TrueValueText
        Get
            Return Messages.GetMessage36()
        End Get
    End Property

    Public ReadOnly Property UserNamePrompt() As String Implements IReportViewerMessages.UserNamePrompt
        Get
            Return Messages.GetMessage37()
        End Get
    End Property

    ''' <summary>
    ''' The View Report caption and the View Report tooltip are separate strings, GetMessage38 and
    ''' GetMessage39.
    ''' </summary>
    Public ReadOnly Property ViewReportButtonText() As String Implements IReportViewerMessages.ViewReportButtonText
        Get
            Return Messages.GetMessage38()
        End Get
    End Property

    Public ReadOnly Property ViewReportButtonToolTip() As String Implements IReportViewerMessages.ViewReportButtonToolTip
        Get
            Return Messages.GetMessage39()
        End Get
    End Property

    ''' <summary>
    ''' The Zoom tooltip and the Zoom menu text use GetMessage41 and GetMessage40.
    ''' </summary>
    Public ReadOnly Property ZoomControlToolTip() As String Implements IReportViewerMessages.ZoomControlToolTip
        Get
            Return Messages.GetMessage41()
        End Get
    End Property

    Public ReadOnly Property ZoomMenuItemText() As String Implements IReportViewerMessages.ZoomMenuItemText
        Get
            Return Messages.GetMessage40()
        End Get
    End Property

    ''' <summary>
    ''' The two named zoom choices in the zoom list use GetMessage22 for page width and GetMessage01
    ''' for whole page, apart from the other zoom strings.
    ''' </summary>
    Public ReadOnly Property ZoomToPageWidth() As String Implements IReportViewerMessages.ZoomToPageWidth
        Get
            Return Messages.GetMessage22()
        End Get
    End Property

    Public ReadOnly Property ZoomToWholePage() As String Implements IReportViewerMessages.ZoomToWholePage
        Get
            Return Messages.GetMessage01()
        End Get
    End Property

End Class
