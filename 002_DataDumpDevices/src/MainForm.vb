' Handles the main window's menu, context-menu, close and slider events for a tool that reads a
' source, shows its data in a hex view and runs the job held in _hashJob over a chosen block
' range. Most bar item clicks hand off to helpers such as StartJob, PauseJob, ConfirmCancelJob,
' OpenFile and OpenDevice. The two trackbars and the start and end spin editors share _startLba,
' _endLba and _lbaCount. Slider handlers wrap their updates in SuspendEvents and ResumeEvents, so
' the _suppressEvents flag stops the value changes they cause from running the handlers again.
Imports System.ComponentModel
Imports System.IO
Imports RENLAVO.Utilities
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils.Taskbar.Core
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout.Utils

Partial Friend NotInheritable Class MainForm
    Inherits XtraForm

    Friend WithEvents _progressPanel As DevExpress.XtraWaitForm.ProgressPanel
    Friend WithEvents _progressPanelItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents _progressBar As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents _progressBarItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents _startItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _helpMenu As DevExpress.XtraBars.BarSubItem
    Friend WithEvents _skinPalette As DevExpress.XtraBars.SkinPaletteDropDownButtonItem
    Friend WithEvents _jobMenu As DevExpress.XtraBars.BarSubItem
    Friend WithEvents _cancelItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _pauseItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _openFolderItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _webSiteItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _checkUpdatesItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _aboutItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _icons As DevExpress.Utils.SvgImageCollection
    Friend WithEvents _blocksDoneEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents _blocksDoneItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents _statusItem As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents _taskbar As DevExpress.Utils.Taskbar.TaskbarAssistant
    Friend WithEvents _contextMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents _contextCopyItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _contextCopyHexItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _contextSelectAllItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents _errorProvider As DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider

    ''' <summary>
    ''' Tells the DevExpress form to appear only after its initialization has finished.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowMode As FormShowMode
        Get
            Return FormShowMode.AfterInitialization
        End Get
    End Property

    Private Sub HandleOpenFolderClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _openFolderItem.ItemClick
        ' The folder is taken from the directory part of the output editor's text, so the output
        ' file itself need not exist yet.
        ShellLauncher.OpenFolder(Path.GetDirectoryName(Me.GetOutputEditor().Text))
    End Sub

    Private Sub HandleCopyHexClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _contextCopyHexItem.ItemClick
        Me.GetHexView().CopyHex()
    End Sub

    ''' <summary>
    ''' While the job is working, closing is refused and the user is asked to cancel the job
    ''' instead. The form then stays open and must be closed again.
    ''' </summary>
    Private Sub HandleClosing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.FormClosing
        If Me._hashJob IsNot Nothing AndAlso Me._hashJob.IsWorking() Then
            e.Cancel = True

            Me.ConfirmCancelJob()
        End If

        ' This runs even when the close was cancelled above, so the active palette name is stored
        ' on every close attempt.
        Patterns.SingletonBase(Of AppSettings).Instance.SetPaletteName(UserLookAndFeel.Default.ActiveSvgPaletteName)
    End Sub

    Private Sub HandleShown(ByVal sender As Object, ByVal e As EventArgs)
        Me.ConfigureForm()
    End Sub

    Private Sub HandleCopyClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _contextCopyItem.ItemClick
        Me.GetHexView().Copy()
    End Sub

    Private Sub HandleSelectAllClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _contextSelectAllItem.ItemClick
        Me.GetHexView().SelectAll()
    End Sub

    ''' <summary>
    ''' One handler serves all three spin editors and picks the action by the control's Name. A spin
    ''' whose name matches none of the cases is ignored.
    ''' </summary>
    Private Sub HandleSpinValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim spin As SpinEdit = DirectCast(sender, SpinEdit)

        Select Case spin.Name
            Case StringDecoder.Decode(1691298222)
                Me.OnOffsetChanged(spin)

            Case StringDecoder.Decode(1691298244)
                Me.OnEndChanged(spin)

            Case StringDecoder.Decode(1691298287)
                Me.OnLengthChanged(spin)

        End Select
    End Sub

    Private Sub HandleInfoClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        ShellLauncher.OpenPath(LabelResources2.GetLabel5())
    End Sub

    Private Sub HandleStopClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _cancelItem.ItemClick
        Me.ConfirmCancelJob()
    End Sub

    Private Sub HandleExitClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Me.Close()
    End Sub

    Private Sub HandleAboutClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _aboutItem.ItemClick
        ' The Using block disposes the modal about dialog once it closes. The dialog is owned by
        ' this form.
        Using form = New AboutDialog()
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub HandleCheckUpdatesClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _checkUpdatesItem.ItemClick
        ' Unlike the about dialog, this one is shown without an owner form.
        Using form = New UpdateForm()
            form.ShowDialog()
        End Using
    End Sub

    Private Sub HandleWebSiteClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _webSiteItem.ItemClick
        ShellLauncher.OpenPath(LabelResources2.GetLabel1())
    End Sub

    Private Sub HandlePauseClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _pauseItem.ItemClick
        Me.PauseJob()
    End Sub

    Private Sub HandleSaveAsClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Me.SaveAs()
    End Sub

    Private Sub HandleOpenImageClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Me.OpenFile()
    End Sub

    Private Sub HandleOpenDeviceClick(ByVal sender As Object, ByVal e As ItemClickEventArgs)
        Me.OpenDevice()
    End Sub

    Private Sub HandleStartClick(ByVal sender As Object, ByVal e As ItemClickEventArgs) Handles _startItem.ItemClick
        ' The job starts only when the source and output texts differ. The error icon stays on the
        ' output editor until something else clears it.
        If Not Me.TextsDiffer() Then
            ' Equal texts put an error on the output editor, and the job is not started.
            Me._errorProvider.SetIconAlignment(Me.GetOutputEditor(), ErrorIconAlignment.MiddleLeft)
            Me._errorProvider.SetError(Me.GetOutputEditor(), StringDecoder.Decode(1691297132))

            Return
        End If

        Me.StartJob()
    End Sub

    ''' <summary>
    ''' Both texts are lowered with the invariant culture, so two paths that differ only in letter
    ''' case count as equal and the job is refused.
    ''' </summary>
    Private Function TextsDiffer() As Boolean
        Return Me.GetSourceEditor().Text.ToLowerInvariant() <> Me.GetOutputEditor().Text.ToLowerInvariant()
    End Function

    Private Sub HandleEndTrackBarChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' A zero _lbaCount would map every position to offset 0, so nothing is synced until it is
        ' set. _suppressEvents stops this handler reacting to values it sets itself.
        If Me._suppressEvents OrElse Me._lbaCount = 0L Then
            Return
        End If

        Try
            Me.SuspendEvents()

            ' Moving the end at or below the start pulls the start trackbar down to the same
            ' position, so start never ends up past end. The start LBA changes as a result, so the
            ' hex view is refreshed too.
            If Me.GetEndTrackBar().Value <= Me.GetStartTrackBar().Value Then
                Me.GetStartTrackBar().Value = Me.GetEndTrackBar().Value
                ' Trackbar positions map to LBAs as value times _lbaCount integer-divided
                ' by 10,000,000, truncating. For example, value 5,000,000 with _lbaCount 2,000
                ' gives (5,000,000 × 2,000) \ 10,000,000 = 1,000.
                Me._startLba = (Me.GetStartTrackBar().Value * Me._lbaCount) \ 10000000
                Me.GetStartSpin().Value = New Decimal(Me._startLba)

                Me.ShowDataAt(Me._reader, Me._startLba)
            End If

            ' At the far right, value 10,000,000 with _lbaCount 2,000 gives (10,000,000 × 2,000) \
            ' 10,000,000 = 2,000, so the end position can reach _lbaCount itself.
            Me._endLba = (Me.GetEndTrackBar().Value * Me._lbaCount) \ 10000000
            Me.GetEndSpin().Value = New Decimal(Me._endLba)

            ' Ranges are refreshed only after both LBAs and both spins hold their new values.
            Me.RefreshRanges()
        Catch ex As Exception
            ' Any failure is shown in a message box. The Finally block still calls ResumeEvents,
            ' so _suppressEvents is never left set and the sliders keep responding.
            XtraMessageBox.Show(ex.Message, StringDecoder.Decode(1691296288), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.ResumeEvents()
        End Try
    End Sub

    Private Sub HandleStartTrackBarChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Unlike the end handler, this one does not check _lbaCount. With _lbaCount 0, every
        ' position computes to LBA 0.
        If Me._suppressEvents Then
            Return
        End If

        Try
            Me.SuspendEvents()

            ' This mirrors the end handler: a start at or past the end pushes the end trackbar up
            ' to match, and the end LBA and end spin are recomputed from it.
            If Me.GetStartTrackBar().Value >= Me.GetEndTrackBar().Value Then
                Me.GetEndTrackBar().Value = Me.GetStartTrackBar().Value
                Me._endLba = (Me.GetEndTrackBar().Value * Me._lbaCount) \ 10000000
                Me.GetEndSpin().Value = New Decimal(Me._endLba)
            End If

            Me._startLba = (Me.GetStartTrackBar().Value * Me._lbaCount) \ 10000000
            Me.GetStartSpin().Value = New Decimal(Me._startLba)

            Me.RefreshRanges()
            ' The hex view is redrawn on every start change, after RefreshRanges, and shows the
            ' data at the new start LBA read through _reader.
            Me.ShowDataAt(Me._reader, Me._startLba)
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, StringDecoder.Decode(1691296288), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.ResumeEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Puts the form back into its idle, loaded state. Every command and input item is enabled
    ''' except pause and cancel, which only apply while a job runs, and the status bar shows the
    ''' given caption.
    ''' </summary>
    Private Sub EnableLoadedControls(ByVal caption As String)
        Me.SetStatusCaption(caption)

        Me.GetOpenImageItem().Enabled = True
        Me.GetOpenDeviceItem().Enabled = True
        Me.GetSaveAsItem().Enabled = True
        Me._startItem.Enabled = True
        Me._pauseItem.Enabled = False
        Me._cancelItem.Enabled = False
        Me._openFolderItem.Enabled = True
        Me.GetExitItem().Enabled = True
        Me.GetOnlineHelpItem().Enabled = True
        Me.GetOutputFileItem().Enabled = True

        ' The progress panel is hidden, while the progress bar item stays visible and enabled.
        Me._progressPanelItem.Visibility = LayoutVisibility.Never

        Me.GetSourceItem().Enabled = True
        Me.GetStartSpinItem().Enabled = True
        Me.GetLengthSpinItem().Enabled = True
        Me.GetStartTrackBarItem().Enabled = True
        Me.GetEndTrackBarItem().Enabled = True
        Me.GetLengthBytesItem().Enabled = True
        Me.GetHashAlgorithmItem().Enabled = True
        Me.GetHexViewItem().Enabled = True
        Me._blocksDoneItem.Enabled = True
        Me._progressBarItem.Enabled = True

        ' The bar is left full at 100, and the taskbar button's progress indicator is cleared.
        Me._progressBar.Position = 100
        Me._taskbar.ProgressMode = TaskbarButtonProgressMode.NoProgress
    End Sub

End Class
