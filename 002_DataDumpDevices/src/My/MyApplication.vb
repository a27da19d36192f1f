' Sets up logging and the DevExpress look at startup, writes a version header to the log, flushes
' the log at shutdown, and turns unhandled exceptions into an error dialog. The logger must be
' assigned before SetSkin and WriteHeader run, because WriteHeader logs through it.
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports Serilog
Imports RENLAVO.Utilities.Patterns

Namespace My
Partial Friend Class MyApplication

#Region " Application Event Handlers "

    Private Sub Application_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown

        ' Serilog should close and flush the logger.
        Serilog.Log.CloseAndFlush()

    End Sub

    Private Sub Application_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup

        ' The log file lies in the program's folder beside its configuration.
        Serilog.Log.Logger = New LoggerConfiguration().WriteTo.File(IO.Path.Combine(IO.Path.GetDirectoryName(New RENLAVO.Utilities.Configuration.XmlConfig().FilePath), "DataDumpDevices.log")).CreateLogger()

        SetSkin()
        ' WriteHeader goes last so its entry reaches the file logger assigned above.
        WriteHeader()

    End Sub

    Private Sub Application_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) _
        Handles Me.UnhandledException

        ' Resets any wait cursor left by the failing code so the dialog is usable.
        Cursor.Current = Cursors.Default
        Dim contextMessage As String = e.Exception.ToString()
        ' The application keeps running unless the user closes the dialog with Abort.
        Dim exitApplication As Boolean = False

        Using dialog As New ErrorDialog
            dialog.SetReportText(contextMessage)
            If dialog.ShowDialog() = DialogResult.Abort Then
                exitApplication = True
            End If
        End Using

        ' When this is False, the application continues after the exception instead of ending.
        e.ExitApplication = exitApplication

    End Sub

#End Region

#Region " Private Helper Methods "

    Private Sub SetSkin()

        ' The skin name is fixed, and only the palette comes from the AppSettings singleton.
        UserLookAndFeel.Default.SetSkinStyle("DevExpress Style", SingletonBase(Of AppSettings).Instance.GetPaletteName())
        WindowsFormsSettings.EnableFormSkins()
        WindowsFormsSettings.UseAdvancedTextEdit = DefaultBoolean.True
        WindowsFormsSettings.AnimationMode = AnimationMode.DisableAll
        XtraMessageBox.ButtonsAlignment = HorizontalAlignment.Right

    End Sub

    Private Sub WriteHeader()
        ' Here we write a header for the startup of the new software version.

        Serilog.Log.Information(My.Resources.StartupMessage, VersionText.GetProductVersionText(), Environment.MachineName, Environment.UserName)

    End Sub


#End Region

End Class
End Namespace
