''' <summary>
''' Gives Friend code access to the application's default My settings.
''' </summary>
<HideModuleName()> _
<DebuggerNonUserCode()> _
Friend Module SettingsProvider

    Friend Function GetSettings() As My.MySettings
        Return My.MySettings.Default
    End Function

End Module
