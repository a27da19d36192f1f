Imports System.IO
Imports DD.Sources
Imports DD.Sources.Streams
Imports RENLAVO.Utilities
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Patterns
Imports DevExpress.Utils.Taskbar.Core
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Friend NotInheritable Class MainForm
    Inherits XtraForm

    ''' <summary>
    ''' The source is loaded and no job is running
    ''' </summary>
    Private Sub SetLoadedState(text As String)

        ' Update status
        SetStatusCaption(text)

        ' Enable/disable tools
        GetOpenImageItem().Enabled = True
        GetOpenDeviceItem().Enabled = True
        GetSaveAsItem().Enabled = True
        GetStartItem().Enabled = True
        GetPauseItem().Enabled = False
        GetStopItem().Enabled = False

        ' Source tab
        GetOpenFolderItem().Enabled = True
        GetExitItem().Enabled = True
        GetStartSpin().Enabled = True
        GetEndSpin().Enabled = True
        GetLengthSpin().Enabled = True
        GetStartTrackBar().Enabled = True
        GetEndTrackBar().Enabled = True
        GetHashChooser().Enabled = True
        GetSourceEditor().Enabled = True
        GetOutputEditor().Enabled = True

        ' Complete progress
        GetProgressBar().Position = 100
        GetProgressBar().Visible = True
        GetBlocksDoneEdit().Visible = True

        ' Disable unwanted menu tools
        GetStartItem().Enabled = True
        GetPauseItem().Enabled = False
        GetStopItem().Enabled = False
    End Sub

    ''' <summary>
    ''' The output file was changed
    ''' </summary>
    Private Sub SetOutputChangedState(text As String)

        ' Update status
        SetStatusCaption(text)

        GetOutputFileItem().Enabled = True
        RefreshRanges()
    End Sub

    ''' <summary>
    ''' No source is loaded
    ''' </summary>
    Private Sub SetNoSourceState(text As String)

        ' Update status
        SetStatusCaption(text)

        ' Enable/disable tools
        GetOpenImageItem().Enabled = True
        GetOpenDeviceItem().Enabled = True
        GetSaveAsItem().Enabled = False
        GetStartItem().Enabled = False
        GetPauseItem().Enabled = False
        GetStopItem().Enabled = False
        GetOpenFolderItem().Enabled = False
        GetExitItem().Enabled = True

        ' Source tab
        GetSourceEditor().EditValue = String.Empty
        GetOutputEditor().EditValue = String.Empty
        GetSourceItem().Enabled = False
        GetOutputFileItem().Enabled = False

        ' Hide the progress panel
        GetProgressPanelItem().Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

        GetStartSpinItem().Enabled = False
        GetEndSpinItem().Enabled = False
        GetLengthSpinItem().Enabled = False
        GetStartTrackBarItem().Enabled = False
        GetEndTrackBarItem().Enabled = False
        GetLengthBytesItem().Enabled = False
        GetHashAlgorithmItem().Enabled = False
        GetHexViewItem().Enabled = False
        GetBlocksDoneItem().Enabled = False
        GetProgressBarItem().Enabled = False
    End Sub

    ''' <summary>
    ''' A source is being loaded
    ''' </summary>
    Private Sub ShowLoadingState(text As String)

        ' Update status
        SetStatusCaption(text)

        GetSourceItem().Enabled = True

        ' Show the progress panel
        GetProgressPanelItem().Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
    End Sub

    ''' <summary>
    ''' The job was paused
    ''' </summary>
    Private Sub SetPausedState(text As String)

        ' Update status
        SetStatusCaption(text)

        GetStartItem().Enabled = True
        GetPauseItem().Enabled = False
        GetStopItem().Enabled = True

        ' The taskbar button shows the job as paused.
        GetTaskbarAssistant().ProgressMode = TaskbarButtonProgressMode.Paused
    End Sub

    ''' <summary>
    ''' The job is under way
    ''' </summary>
    Private Sub SetBusyState(text As String)

        ' Update status
        SetStatusCaption(text)

        ' Enable/disable tools
        GetOpenImageItem().Enabled = False
        GetOpenDeviceItem().Enabled = False
        GetSaveAsItem().Enabled = False
        GetStartItem().Enabled = False
        GetPauseItem().Enabled = True
        GetStopItem().Enabled = True

        ' Source tab
        GetStartSpin().Enabled = False
        GetEndSpin().Enabled = False
        GetLengthSpin().Enabled = False
        GetStartTrackBar().Enabled = False
        GetEndTrackBar().Enabled = False
        GetHashChooser().Enabled = False

        GetTaskbarAssistant().ProgressMode = TaskbarButtonProgressMode.Normal
    End Sub

    ''' <summary>
    ''' A source was opened
    ''' </summary>
    Private Sub SetSourceOpenState(text As String)

        ' Update status
        SetStatusCaption(text)

        GetSaveAsItem().Enabled = True
        GetSourceItem().Enabled = True

        ' Hide the progress panel
        GetProgressPanelItem().Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never

        GetStartSpinItem().Enabled = True
        GetEndSpinItem().Enabled = True
        GetLengthSpinItem().Enabled = True
        GetStartTrackBarItem().Enabled = True
        GetEndTrackBarItem().Enabled = True
        GetLengthBytesItem().Enabled = True
        GetHashAlgorithmItem().Enabled = True
        GetHexViewItem().Enabled = True
        GetBlocksDoneItem().Enabled = True
        GetProgressBarItem().Enabled = True
    End Sub

    ''' <summary>
    ''' Ignore change events of the range controls
    ''' </summary>
    Private Sub SuspendEvents()
        ' This is a single flag, not a counter. A nested suspend and resume pair would clear it
        ' for the outer caller as well.
        _suppressEvents = True
    End Sub

    ''' <summary>
    ''' Handle change events of the range controls again
    ''' </summary>
    Private Sub ResumeEvents()
        _suppressEvents = False
    End Sub

    ''' <summary>
    ''' Fill form items with the default values from app settings
    ''' </summary>
    Private Sub ConfigureForm()

        ' Disable customization
        GetBarManager().AllowCustomization = False
        GetBarManager().AllowQuickCustomization = False
        GetMainLayout().AllowCustomization = False

        ' Caption
        Me.Text = VersionText.GetTitle()

        ' Set last selected mode
        GetHashChooser().SelectedIndex = SingletonBase(Of AppSettings).Instance.GetHashAlgorithmIndex()

        ' Initially, there is NO source so disable all these controls
        SetNoSourceState(StringDecoder.Decode(1691296407))
    End Sub

    ''' <summary>
    ''' Set the name of the source
    ''' </summary>
    Private Sub SetSourceName(sourceName As String)

        _reportTitle = sourceName
        GetSourceEditor().Text = sourceName
    End Sub

    Private Sub SetSource(sourceName As String, sourceType As SourceType)
        _sourceType = sourceType
        SetSourceName(sourceName)
    End Sub

    ''' <summary>
    ''' Set the size of the source (UI)
    ''' </summary>
    Private Sub ApplyImageSize(address As Long)

        Try
            ' Setting spinner values below would otherwise raise the range change handlers while
            ' the bounds are only half updated.
            SuspendEvents()

            ' Reset the taskbar progress
            GetTaskbarAssistant().ProgressMode = TaskbarButtonProgressMode.NoProgress

            ' Calculate offset, LBA count and end
            _startLba = 0
            ' _lbaCount holds the LBA count of the source. It is the upper bound for the start,
            ' the end and the length.
            _lbaCount = SourceUtils.Calculation.LbaFromAddress(address)
            ' The end starts at the LBA count, so the whole source is selected after loading.
            _endLba = _lbaCount

            ' Set track bars
            GetStartTrackBar().Properties.Maximum = 10000000
            GetStartTrackBar().Properties.TickFrequency = 1000000
            SetTrackPosition(GetStartTrackBar(), _startLba)
            GetEndTrackBar().Properties.Maximum = 10000000
            GetEndTrackBar().Properties.TickFrequency = 1000000
            SetTrackPosition(GetEndTrackBar(), _endLba)

            ' Set max. value of spinners (must be done before setting the value)
            GetStartSpin().Properties.MaxValue = _lbaCount
            GetEndSpin().Properties.MaxValue = _lbaCount
            GetLengthSpin().Properties.MaxValue = _lbaCount

            ' Set new offset
            GetStartSpin().Value = _startLba
            GetEndSpin().Value = _endLba

            RefreshRanges()
            GetStartSpin().Select()

        Catch
        Finally
            ' The flag is cleared in Finally, so an exception swallowed by the empty Catch cannot
            ' leave the range controls ignored for good.
            ResumeEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Load a disk image
    ''' </summary>
    Private Sub OpenImageFile(filePath As String)
        ' _sourceLoader is assigned before LoadSource runs, because SetMode reads
        ' _sourceLoader.GetSourcePath() when the loader reports Loading or Loaded.
        _sourceLoader = New SourceLoader(AddressOf SetMode)
        _sourceLoader.LoadSource(filePath)
    End Sub

    ''' <summary>
    ''' Update Hex Editor with new data
    ''' </summary>
    Private Sub ShowBytes(data As Byte())

        ' A null or empty buffer leaves the previous preview in place.
        If Not ByteArrayExtension.IsNullOrEmpty(data) Then
            GetHexView().ByteProvider = New Be.Windows.Forms.DynamicByteProvider(data)
        End If
    End Sub

    ''' <summary>
    ''' Show the 512-byte sector at the passed LBA in the Hex Editor
    ''' </summary>
    Private Sub ShowDataAt(reader As BinaryReader, lba As Long)

        reader.BaseStream.Position = SourceUtils.Calculation.AddressFromLba(lba)
        ShowBytes(reader.ReadBytes(512))
    End Sub

    ''' <summary>
    ''' Set the output file and update label
    ''' </summary>
    Private Sub SetFilePath(filePath As String)

        ' _filePath must be set before SetMode(PathChanged). That call reaches RefreshRanges,
        ' which decides from _filePath whether the job can start.
        _filePath = filePath

        ' Update UI
        GetOutputEditor().Text = _filePath

        ' Checks
        SetMode(SourceMode.PathChanged, Nothing)
        ' When TextsDiffer returns False, an error icon is shown on the output file editor.
        If Not TextsDiffer() Then
            GetErrorProvider().SetIconAlignment(GetOutputEditor(), ErrorIconAlignment.MiddleLeft)
            GetErrorProvider().SetError(GetOutputEditor(), StringDecoder.Decode(1691297132))
        End If

    End Sub

    ''' <summary>
    ''' Update progress bar
    ''' </summary>
    Private Sub UpdateProgress(value As Long)

        ' Update progress bar and text
        Try

            ' This is the percent of the job's byte range already done. For example, start 0, end
            ' 1,048,576 and value 524,288 give 50. If end equals start the division throws, and
            ' the Catch below swallows it.
            Dim position As Integer = CInt(((value - _hashJob.GetStartOffset()) * 100) \ (_hashJob.GetEndOffset() - _hashJob.GetStartOffset()))
            GetProgressBar().Position = position
            GetTaskbarAssistant().ProgressCurrentValue = position
            ' This shows the count of 512-byte blocks done so far; 524,288 bytes done shows 1,024.
            GetBlocksDoneEdit().Text = FormatNumber((value - _hashJob.GetStartOffset()) \ 512, 0)

        Catch ex As Exception

            ' Progress update failed, just ignore it.. non-critical stuff

        End Try
    End Sub

    ''' <summary>
    ''' Ask user what to do if a job is in progress
    ''' </summary>
    Private Sub ConfirmCancelJob()
        If _hashJob IsNot Nothing AndAlso _hashJob.IsWorking() Then

            ' Ask the user what to do
            _hashJob.Pause()
            Dim result = XtraMessageBox.Show(StringDecoder.Decode(1691296420), StringDecoder.Decode(1691296464),
                                              MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
            Select Case result
                Case DialogResult.Yes
                    _hashJob.Cancel()
                Case DialogResult.No
                    _hashJob.Resume()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Pause the job
    ''' </summary>
    Private Sub PauseJob()

        ' Pause job
        If _hashJob IsNot Nothing AndAlso _hashJob.IsWorking() Then
            ' Only a working job is paused, so calling this with no job or a finished job changes
            ' nothing.
            _hashJob.Pause()
            SetPausedState(StringDecoder.Decode(1691296508))
        End If
    End Sub

    ''' <summary>
    ''' Clear the output file
    ''' </summary>
    Private Sub ClearFilePath()
        _filePath = String.Empty
        GetOutputEditor().Text = String.Empty
    End Sub

    ''' <summary>
    ''' Select the output file
    ''' </summary>
    Private Sub SaveAs()

        ' Clear errors
        GetErrorProvider().SetError(GetOutputEditor(), String.Empty)

        ' Request the user to specify a file for the extracted data
        Try
            Using SaveFileDialog As New SaveFileDialog
                SaveFileDialog.Reset()
                SaveFileDialog.Filter = StringDecoder.Decode(1691296271)

                ' Get last used folder
                SaveFileDialog.InitialDirectory = SingletonBase(Of AppSettings).Instance.GetOutputFolder()
                ' The suggested name is built from the source name, its type and the current start
                ' and end.
                SaveFileDialog.FileName = FileNameHelper.GetDisplayName(_reportTitle, _sourceType, _startLba, _endLba)
                SaveFileDialog.OverwritePrompt = True

                If SaveFileDialog.ShowDialog() = DialogResult.OK Then
                    ' Save setting for next time
                    SingletonBase(Of AppSettings).Instance.SetOutputFolder(Path.GetDirectoryName(SaveFileDialog.FileName))
                    ' Use the selected file
                    SetFilePath(SaveFileDialog.FileName)
                End If
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, StringDecoder.Decode(1691296288), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Open an image file to replace the current device/file.
    ''' </summary>
    Private Sub OpenFile()
        Try

            ' Set the cursor
            Cursor.Current = Cursors.WaitCursor

            ' Open the file
            Using OpenFileDialog As New OpenFileDialog
                OpenFileDialog.Reset()
                OpenFileDialog.Multiselect = False

                ' Get settings from last successful load
                OpenFileDialog.InitialDirectory = SingletonBase(Of AppSettings).Instance.GetFolderPath()
                OpenFileDialog.Filter = AppStrings.Banner
                OpenFileDialog.FilterIndex = SingletonBase(Of AppSettings).Instance.GetFilterIndex()

                If OpenFileDialog.ShowDialog() = DialogResult.OK Then
                    ' Clear errors
                    GetErrorProvider().SetIconAlignment(GetSourceEditor(), ErrorIconAlignment.MiddleLeft)
                    ' The source error is cleared only after the user has picked a file, so
                    ' cancelling keeps any existing error.
                    GetErrorProvider().SetError(GetSourceEditor(), String.Empty)

                    ' Save setting for next time
                    SingletonBase(Of AppSettings).Instance.SetFolderPath(Path.GetDirectoryName(OpenFileDialog.FileName))
                    ' The chosen file type filter is remembered along with the folder.
                    SingletonBase(Of AppSettings).Instance.SetFilterIndex(OpenFileDialog.FilterIndex)

                    ' Load image file
                    OpenImageFile(OpenFileDialog.FileName)
                End If
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, StringDecoder.Decode(1691296288), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Restore the cursor
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Open a device as source data (to replace the current device/file)
    ''' </summary>
    Private Sub OpenDevice()
        Try

            ' Set the cursor
            Cursor.Current = Cursors.WaitCursor

            ' Open the dialog box
            Using OpenDeviceDialog As New DeviceDialog

                ' Show dialog box
                If OpenDeviceDialog.ShowDialog() = DialogResult.OK Then
                    ' All ok. Else just ignore!

                    ApplyImageSize(OpenDeviceDialog.GetSelectedDevice().Bytes)

                    ' Clear errors
                    GetErrorProvider().SetIconAlignment(GetSourceEditor(), ErrorIconAlignment.MiddleLeft)
                    GetErrorProvider().SetError(GetSourceEditor(), String.Empty)

                    ' Open the device
                    SetMode(SourceMode.DeviceOpened, OpenDeviceDialog.GetSelectedDevice().DeviceID)
                End If
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, StringDecoder.Decode(1691296288), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Restore the cursor
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Set the status text (UI)
    ''' </summary>
    Private Sub SetStatusCaption(text As String)

        GetStatusItem().Caption = text
    End Sub

    ''' <summary>
    ''' Start a new job or resume the running one
    ''' </summary>
    Private Sub StartJob()

        ' A job that is still working, including a paused one, is resumed rather than replaced by
        ' a new one.
        If _hashJob IsNot Nothing AndAlso _hashJob.IsWorking() Then
            _hashJob.Resume()
            SetBusyState(StringDecoder.Decode(1691296316))
            Return
        End If

        ' Validate length
        If (GetLengthSpin().Value = 0) OrElse (_selectionLength = 0) Then
            GetErrorProvider().ClearErrors()
            GetErrorProvider().SetIconAlignment(GetLengthSpin(), ErrorIconAlignment.MiddleLeft)
            GetErrorProvider().SetError(GetLengthSpin(), StringDecoder.Decode(1691296334))
            Return
        End If

        ' The chosen algorithm is saved before the job starts, so ConfigureForm restores it on the
        ' next run.
        SingletonBase(Of AppSettings).Instance.SetHashAlgorithmIndex(GetHashChooser().SelectedIndex)
        Dim hashKind As HashAlgorithmKind = CType(CInt(GetHashChooser().EditValue), HashAlgorithmKind)

        ' Start a new async job
        _hashJob = New FileHashJob(Sub(info As JobReport)
                                           Select Case info.State
                                               Case JobState.Started
                                                   SetBusyState(StringDecoder.Decode(1691296316))
                                               Case JobState.Cancelled
                                                   EnableLoadedControls(StringDecoder.Decode(1691296368))
                                                   WriteCancelledReport(_hashJob)
                                                   ' A cancelled or failed job may leave no output
                                                   ' file, so it is opened only if it exists. The
                                                   ' report is written first.
                                                   If File.Exists(_hashJob.GetOutputPath()) Then
                                                       ShellLauncher.OpenFile(_hashJob.GetOutputPath())
                                                   End If
                                               Case JobState.Failed
                                                   EnableLoadedControls(StringDecoder.Decode(1691296652))
                                                   XtraMessageBox.Show(info.Error.Message, StringDecoder.Decode(1691296652), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                   GetTaskbarAssistant().ProgressMode = TaskbarButtonProgressMode.Error
                                                   WriteExceptionReport(_hashJob, info)
                                                   If File.Exists(_hashJob.GetOutputPath()) Then
                                                       ShellLauncher.OpenFile(_hashJob.GetOutputPath())
                                                   End If
                                               Case JobState.Progress
                                                   UpdateProgress(info.Offset)
                                               Case JobState.DataAvailable
                                                   ShowBytes(_hashJob.GetBufferPreview())
                                               Case JobState.Completed
                                                   UpdateProgress(info.Offset)
                                                   SetLoadedState(StringDecoder.Decode(1691296368))
                                                   WriteCompletedReport(_hashJob)
                                                   If File.Exists(_hashJob.GetOutputPath()) Then
                                                       ShellLauncher.OpenFile(_hashJob.GetOutputPath())
                                                   End If
                                           End Select
                                       End Sub)

        ' The job receives the byte offset and byte length, not the LBA values shown in the
        ' spinners.
        _hashJob.Begin(_sourceStream, _addressOffset, _addressLength, _filePath, hashKind)
    End Sub

    ''' <summary>
    ''' Handle a status change of the source
    ''' </summary>
    Private Sub SetMode(mode As SourceMode, message As String)

        Select Case mode
            Case SourceMode.Loading
                ShowLoadingState(StringDecoder.Decode(1691296663))
                SetSourceName(_sourceLoader.GetSourcePath())
            Case SourceMode.Loaded
                SetSourceOpenState(StringDecoder.Decode(1691296678))
                ' The range is sized from the new source before its stream and reader replace the
                ' previous ones.
                ApplyImageSize(_sourceLoader.GetLength())
                SetSource(_sourceLoader.GetSourcePath(), _sourceLoader.GetSourceType())
                ' A new source drops the previous output file, so the user must choose it again.
                ClearFilePath()
                _reader?.Close()
                _sourceStream = _sourceLoader.GetStream()
                _reader = New BinaryReader(_sourceStream)
                ' The preview starts at LBA 0 of the new source.
                ShowDataAt(_reader, 0)
            Case SourceMode.DeviceOpened
                SetSourceOpenState(StringDecoder.Decode(1691296715))
                SetSource(message, SourceType.PhysicalDrive)
                ClearFilePath()
                ' SetSource has just stored the device ID in _reportTitle, and the disk stream is
                ' opened by that name. SetSource must therefore run before this line.
                _reader?.Close()
                _sourceStream = New DiskStream(_reportTitle)
                _reader = New BinaryReader(_sourceStream)
                ShowDataAt(_reader, 0)
            Case SourceMode.PathChanged
                SetOutputChangedState(String.Empty)
            Case SourceMode.Failed
                SetNoSourceState(StringDecoder.Decode(1691296735))
                XtraMessageBox.Show(message, StringDecoder.Decode(1691296288), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub

    ''' <summary>
    ''' Recalculate the selected range (UI)
    ''' </summary>
    Private Sub RefreshRanges()

        ' The start, end and length are in LBAs. Only the byte addresses computed here are passed
        ' to the job in StartJob.
        _selectionLength = _endLba - _startLba
        _addressOffset = SourceUtils.Calculation.AddressFromLba(_startLba)
        _addressLength = SourceUtils.Calculation.AddressFromLba(_selectionLength)

        ' Starting needs both a nonzero length and an output path. Only the first and last
        ' branches change the status text; the other two leave it as it was.
        If _addressLength = 0 AndAlso Not String.IsNullOrEmpty(_filePath) Then
            GetStartItem().Enabled = False
            SetStatusCaption(StringDecoder.Decode(1691296748))
        ElseIf _addressLength = 0 Then
            GetStartItem().Enabled = False
        ElseIf String.IsNullOrEmpty(_filePath) Then
            GetStartItem().Enabled = False
        Else
            GetStartItem().Enabled = True
            GetOpenFolderItem().Enabled = True
            SetStatusCaption(StringDecoder.Decode(1691296368))
        End If

        GetLengthSpin().Value = _selectionLength
        ' This shows the selected length in bytes, formatted for display.
        GetLengthBytesEditor().EditValue = StringExtension.ToFormattedString(_addressLength)
    End Sub

    ''' <summary>
    ''' To be called when the end spin is changed
    ''' </summary>
    Private Sub OnEndChanged(spin As SpinEdit)

        If Not _suppressEvents Then
            Try
                SuspendEvents()
                ' This handler sets the end of the range (_endLba). The
                ' end is clamped first to the LBA count, then to no less than the start.
                _endLba = CLng(spin.Value)

                ' Validate changes
                If _endLba > _lbaCount Then
                    _endLba = _lbaCount
                End If
                If _endLba < _startLba Then
                    _endLba = _startLba
                End If

                ' The clamped value is written back, so the spinner never shows an end outside the
                ' range.
                SetSpinValue(spin, _endLba)
                SetTrackPosition(GetEndTrackBar(), _endLba)
                RefreshRanges()
            Catch
            Finally
                ResumeEvents()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' To be called when the length spin is changed
    ''' </summary>
    Private Sub OnLengthChanged(spin As SpinEdit)

        If Not _suppressEvents Then
            If _hashJob Is Nothing OrElse Not _hashJob.IsWorking() Then
                Try
                    SuspendEvents()
                    ' The length is ignored while a job is working. Events stay suppressed so that
                    ' writing the clamped values back does not re-enter these handlers.
                    _selectionLength = CLng(spin.Value)

                    ' Validate changes
                    If _startLba + _selectionLength > _lbaCount Then
                        ' Just reset the length
                        _endLba = _lbaCount
                        _selectionLength = _endLba - _startLba
                    Else
                        _endLba = _startLba + _selectionLength
                    End If

                    SetSpinValue(spin, _selectionLength)
                    SetTrackPosition(GetStartTrackBar(), _startLba)
                    SetSpinValue(GetEndSpin(), _endLba)
                    SetTrackPosition(GetEndTrackBar(), _endLba)
                    RefreshRanges()
                Catch
                Finally
                    ResumeEvents()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set the passed value in the spinner control
    ''' </summary>
    Private Sub SetSpinValue(spn As SpinEdit, value As Long)

        spn.Value = value
    End Sub

    ''' <summary>
    ''' To be called when the offset spin is changed
    ''' </summary>
    Private Sub OnOffsetChanged(spin As SpinEdit)

        If Not _suppressEvents Then
            If _hashJob Is Nothing OrElse Not _hashJob.IsWorking() Then
                Try
                    SuspendEvents()
                    ' The start is clamped to the range from 0 to the LBA count. It is ignored
                    ' while a job is working.
                    _startLba = CLng(spin.Value)

                    ' Validate changes
                    If _startLba < 0 Then
                        ' Just reset the values
                        _startLba = 0
                    End If
                    If _startLba > _lbaCount Then
                        _startLba = _lbaCount
                    End If

                    ' Set new end, no further than the LBA count
                    If _startLba > _endLba Then
                        _endLba = Math.Min(_startLba + _selectionLength, _lbaCount)
                        SetSpinValue(GetEndSpin(), _endLba)
                        SetTrackPosition(GetEndTrackBar(), _endLba)
                    End If

                    ' Set new start
                    SetSpinValue(spin, _startLba)
                    SetTrackPosition(GetStartTrackBar(), _startLba)

                    ' Update UI with new start
                    RefreshRanges()

                    ' Show the data at the new start
                    ShowDataAt(_reader, _startLba)
                Catch
                Finally
                    ResumeEvents()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Set the track bar position for the passed value
    ''' </summary>
    Private Sub SetTrackPosition(track As TrackBarControl, value As Long)

        ' An empty source has an LBA count of zero. Without this return the scaling below would
        ' divide by zero.
        If _lbaCount = 0 Then
            track.Value = 0
            Return
        End If

        ' The track bars run from 0 to 10,000,000, so the value is scaled against the LBA count.
        ' For example, 500,000 of 2,000,000 LBAs gives 2,500,000. Integer division drops the
        ' remainder, and the product fits in a Long only while the value stays below about 922
        ' billion.
        Dim position As Long = (value * 10000000) \ _lbaCount
        track.Value = CInt(position)
    End Sub

End Class
