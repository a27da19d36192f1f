Imports DataDump.Devices
Imports RENLAVO.Utilities.Configuration

''' <summary>
''' Help > Check for updates: UpdateForm asks the release server of the setting ReleaseServer and
''' shows a newer version with the download button, an equal one as none, a stopped server as a
''' failed check.
''' </summary>
Public Class UpdateFormTests

    <Fact>
    Public Sub ShowsTheReleaseServersAnswer()
        Dim program = GetType(UpdateForm).Assembly
        Dim product = Path.GetFileNameWithoutExtension(program.Location)
        Dim current = program.GetName().Version
        Dim newer = New Version(current.Major, current.Minor + 1, 0, 0)
        Using server As New ReleaseServerRun()
            Call New XmlConfig().SetValue("ReleaseServer", server.Address)
            server.Announce(product, newer)
            Dim shown = Check()
            Assert.Contains(String.Format(LocalizedResources.GetMessageText01(), newer), shown.Text)
            Assert.True(shown.Download)

            server.Announce(product, current)
            shown = Check()
            Assert.Contains(String.Format(LocalizedResources.GetMessageText08(), product), shown.Text)
            Assert.False(shown.Download)
        End Using

        Dim failed = Check()
        Assert.Contains(LocalizedResources.GetMessageText11(), failed.Text)
        Assert.False(failed.Download)
    End Sub

    ''' <summary>
    ''' Shows the form, runs its messages until the check's answer follows the progress line, and
    ''' gives whether the download button shows and the text.
    ''' </summary>
    Private Shared Function Check() As (Download As Boolean, Text As String)
        Dim result As (Download As Boolean, Text As String)
        OnFormThread(Sub()
                         Using form As New UpdateForm()
                             form.Show()
                             PumpUntil(Function() form.ReportMemo.Text <> "" AndAlso
                                           Not form.ReportMemo.Text.TrimEnd().EndsWith(LocalizedResources.GetMessageText05()))
                             result = (form.DownloadButton.Visible, form.ReportMemo.Text)
                         End Using
                     End Sub)
        Return result
    End Function

End Class
