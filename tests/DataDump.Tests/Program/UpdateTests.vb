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
            Using form = ShowChecked()
                Assert.True(form.DownloadButton.Visible)
                Assert.Contains(String.Format(LocalizedResources.GetMessageText01(), newer), form.ReportMemo.Text)
            End Using

            server.Announce(product, current)
            Using form = ShowChecked()
                Assert.False(form.DownloadButton.Visible)
                Assert.Contains(String.Format(LocalizedResources.GetMessageText08(), product), form.ReportMemo.Text)
            End Using
        End Using

        Using form = ShowChecked()
            Assert.False(form.DownloadButton.Visible)
            Assert.Contains(LocalizedResources.GetMessageText11(), form.ReportMemo.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Shows the form and runs its messages until the check's answer follows the progress line.
    ''' </summary>
    Private Shared Function ShowChecked() As UpdateForm
        Dim form As New UpdateForm()
        form.Show()
        Dim deadline = Date.Now.AddSeconds(30)
        Do
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop Until Date.Now > deadline OrElse
            (form.ReportMemo.Text <> "" AndAlso Not form.ReportMemo.Text.TrimEnd().EndsWith(LocalizedResources.GetMessageText05()))
        Return form
    End Function

End Class
