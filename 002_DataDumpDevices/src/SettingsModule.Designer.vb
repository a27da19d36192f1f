<HideModuleName(), DebuggerNonUserCode()>
Friend Module SettingsModule

  <System.ComponentModel.Design.HelpKeyword("My.Settings")>
  Friend ReadOnly Property AppSettings() As My.MySettings
    Get
      Return My.MySettings.GetSettings()
    End Get
  End Property

End Module
