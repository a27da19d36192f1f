Imports System.IO
Imports DD.Sources
Imports DevExpress.Utils.Taskbar
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraLayout
Imports Microsoft.VisualBasic.CompilerServices

<DesignerGenerated>
Partial Friend NotInheritable Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Public Sub New()
        AddHandler Me.HandleCreated, Sub(sender As Object, e As EventArgs)
                                         Dim bounds As Rectangle
                                         bounds = Screen.PrimaryScreen.Bounds
                                         Dim width As Integer = CInt(bounds.Width / 1.64)
                                         bounds = Screen.PrimaryScreen.Bounds
                                         MyBase.Size = New Size(width, CInt(bounds.Height / 1.5))
                                         MyBase.CenterToScreen()
                                     End Sub
        InitializeComponent()
        GetHexView().ConfigureReadOnlyView()
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <DebuggerNonUserCode>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <DebuggerStepThrough>
    Private Sub InitializeComponent()
        _components = New System.ComponentModel.Container()
        _barManager = New BarManager(_components)
        _mainBar = New Bar()
        _statusBar = New Bar()
        _barDockTop = New BarDockControl()
        _barDockBottom = New BarDockControl()
        _barDockLeft = New BarDockControl()
        _barDockRight = New BarDockControl()
        _fileMenu = New BarSubItem()
        _openItem = New BarButtonItem()
        _openDeviceItem = New BarButtonItem()
        _saveItem = New BarButtonItem()
        _exitItem = New BarButtonItem()
        _jobMenu = New BarSubItem()
        _startItem = New BarButtonItem()
        _pauseItem = New BarButtonItem()
        _cancelItem = New BarButtonItem()
        _openFolderItem = New BarButtonItem()
        _helpMenu = New BarSubItem()
        _onlineHelpItem = New BarButtonItem()
        _webSiteItem = New BarButtonItem()
        _checkUpdatesItem = New BarButtonItem()
        _aboutItem = New BarButtonItem()
        _skinPalette = New SkinPaletteDropDownButtonItem()
        _statusItem = New BarStaticItem()
        _contextMenu = New PopupMenu(_components)
        _contextCopyItem = New BarButtonItem()
        _contextCopyHexItem = New BarButtonItem()
        _contextSelectAllItem = New BarButtonItem()
        _icons = New DevExpress.Utils.SvgImageCollection(_components)
        _taskbar = New TaskbarAssistant(_components)
        _errorProvider = New DXErrorProvider(_components)
        _layoutControl = New LayoutControl()
        _layoutRoot = New LayoutControlGroup()
        _viewSettings = New LabelSeparatorControl()
        _pathEdit = New DevExpress.XtraEditors.TextEdit()
        _nameEdit = New DevExpress.XtraEditors.TextEdit()
        _optionsSettings = New LabelSeparatorControl()
        _widthSpin = New DevExpress.XtraEditors.SpinEdit()
        _startTrackBar = New DevExpress.XtraEditors.TrackBarControl()
        _heightSpin = New DevExpress.XtraEditors.SpinEdit()
        _endTrackBar = New DevExpress.XtraEditors.TrackBarControl()
        _countSpin = New DevExpress.XtraEditors.SpinEdit()
        _lengthBytesEdit = New DevExpress.XtraEditors.TextEdit()
        _hashCombo = New DevExpress.XtraEditors.ImageComboBoxEdit()
        _hexView = New BorderedHexBox()
        _progressBar = New DevExpress.XtraEditors.ProgressBarControl()
        _blocksDoneEdit = New DevExpress.XtraEditors.TextEdit()
        _progressPanel = New DevExpress.XtraWaitForm.ProgressPanel()
        _topSpacer = New EmptySpaceItem()
        _viewSettingsItem = New LayoutControlItem()
        _pathItem = New LayoutControlItem()
        _nameItem = New LayoutControlItem()
        _optionsItem = New LayoutControlItem()
        _optionsSpacer = New EmptySpaceItem()
        _widthItem = New LayoutControlItem()
        _startTrackBarItem = New LayoutControlItem()
        _heightItem = New LayoutControlItem()
        _endTrackBarItem = New LayoutControlItem()
        _sizeSpacer = New EmptySpaceItem()
        _countItem = New LayoutControlItem()
        _countSpacer = New EmptySpaceItem()
        _lengthBytesItem = New LayoutControlItem()
        _hashItem = New LayoutControlItem()
        _labelSpacer = New EmptySpaceItem()
        _hexViewItem = New LayoutControlItem()
        _progressBarItem = New LayoutControlItem()
        _blocksDoneItem = New LayoutControlItem()
        _progressPanelItem = New LayoutControlItem()
        CType(_barManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(_layoutControl, System.ComponentModel.ISupportInitialize).BeginInit()
        _layoutControl.SuspendLayout()
        SuspendLayout()
        '
        ' _barManager
        '
        _barManager.Bars.AddRange(New Bar() {_mainBar, _statusBar})
        _barManager.DockControls.Add(_barDockTop)
        _barManager.DockControls.Add(_barDockBottom)
        _barManager.DockControls.Add(_barDockLeft)
        _barManager.DockControls.Add(_barDockRight)
        _barManager.Form = Me
        _barManager.Items.AddRange(New BarItem() {_fileMenu, _openItem, _openDeviceItem, _saveItem, _exitItem, _jobMenu, _startItem, _pauseItem, _cancelItem, _openFolderItem, _helpMenu, _onlineHelpItem, _webSiteItem, _checkUpdatesItem, _aboutItem, _skinPalette, _statusItem, _contextCopyItem, _contextCopyHexItem, _contextSelectAllItem})
        _barManager.MainMenu = _mainBar
        _barManager.StatusBar = _statusBar
        _barManager.SetPopupContextMenu(_hexView, _contextMenu)
        '
        ' _mainBar
        '
        _mainBar.BarName = "Main menu"
        _mainBar.DockStyle = BarDockStyle.Top
        _mainBar.AddItems(New BarItem() {_fileMenu, _jobMenu, _helpMenu, _skinPalette})
        _mainBar.Text = "Main menu"
        '
        ' _statusBar
        '
        _statusBar.BarName = "Status bar"
        _statusBar.DockStyle = BarDockStyle.Bottom
        _statusBar.AddItems(New BarItem() {_statusItem})
        _statusBar.Text = "Status bar"
        '
        ' _barDockTop
        '
        _barDockTop.Dock = DockStyle.Top
        _barDockTop.Manager = _barManager
        '
        ' _barDockBottom
        '
        _barDockBottom.Dock = DockStyle.Bottom
        _barDockBottom.Manager = _barManager
        '
        ' _barDockLeft
        '
        _barDockLeft.Dock = DockStyle.Left
        _barDockLeft.Manager = _barManager
        '
        ' _barDockRight
        '
        _barDockRight.Dock = DockStyle.Right
        _barDockRight.Manager = _barManager
        '
        ' _fileMenu
        '
        _fileMenu.Caption = "File"
        _fileMenu.AddItems(New BarItem() {_openItem, _openDeviceItem, _saveItem, _exitItem})
        _fileMenu.Name = "_fileMenu"
        '
        ' _openItem
        '
        _openItem.Caption = "Open image file..."
        _openItem.Name = "_openItem"
        '
        ' _openDeviceItem
        '
        _openDeviceItem.Caption = "Open device..."
        _openDeviceItem.Name = "_openDeviceItem"
        '
        ' _saveItem
        '
        _saveItem.Caption = "Choose output file..."
        _saveItem.Name = "_saveItem"
        '
        ' _exitItem
        '
        _exitItem.Caption = "Exit"
        _exitItem.Name = "_exitItem"
        '
        ' _jobMenu
        '
        _jobMenu.Caption = "Job"
        _jobMenu.AddItems(New BarItem() {_startItem, _pauseItem, _cancelItem, _openFolderItem})
        _jobMenu.Name = "_jobMenu"
        '
        ' _startItem
        '
        _startItem.Caption = "Start / resume"
        _startItem.Name = "_startItem"
        '
        ' _pauseItem
        '
        _pauseItem.Caption = "Pause"
        _pauseItem.Name = "_pauseItem"
        '
        ' _cancelItem
        '
        _cancelItem.Caption = "Cancel"
        _cancelItem.Name = "_cancelItem"
        '
        ' _openFolderItem
        '
        _openFolderItem.Caption = "Open output folder"
        _openFolderItem.Name = "_openFolderItem"
        '
        ' _helpMenu
        '
        _helpMenu.Caption = "Help"
        _helpMenu.AddItems(New BarItem() {_onlineHelpItem, _webSiteItem, _checkUpdatesItem, _aboutItem})
        _helpMenu.Name = "_helpMenu"
        '
        ' _onlineHelpItem
        '
        _onlineHelpItem.Caption = "Online help"
        _onlineHelpItem.Name = "_onlineHelpItem"
        '
        ' _webSiteItem
        '
        _webSiteItem.Caption = "Web site"
        _webSiteItem.Name = "_webSiteItem"
        '
        ' _checkUpdatesItem
        '
        _checkUpdatesItem.Caption = "Check for updates..."
        _checkUpdatesItem.Name = "_checkUpdatesItem"
        '
        ' _aboutItem
        '
        _aboutItem.Caption = "About..."
        _aboutItem.Name = "_aboutItem"
        '
        ' _skinPalette
        '
        _skinPalette.Caption = "Palette"
        _skinPalette.Name = "_skinPalette"
        '
        ' _statusItem
        '
        _statusItem.Name = "_statusItem"
        '
        ' _contextMenu
        '
        _contextMenu.AddItems(New BarItem() {_contextCopyItem, _contextCopyHexItem, _contextSelectAllItem})
        _contextMenu.Manager = _barManager
        _contextMenu.Name = "_contextMenu"
        '
        ' _contextCopyItem
        '
        _contextCopyItem.Caption = "Copy"
        _contextCopyItem.Name = "_contextCopyItem"
        '
        ' _contextCopyHexItem
        '
        _contextCopyHexItem.Caption = "Copy hex"
        _contextCopyHexItem.Name = "_contextCopyHexItem"
        '
        ' _contextSelectAllItem
        '
        _contextSelectAllItem.Caption = "Select all"
        _contextSelectAllItem.Name = "_contextSelectAllItem"
        '
        ' _taskbar
        '
        _taskbar.ParentControl = Me
        '
        ' _errorProvider
        '
        _errorProvider.ContainerControl = Me
        '
        ' _layoutControl
        '
        _layoutControl.Controls.Add(_viewSettings)
        _layoutControl.Controls.Add(_pathEdit)
        _layoutControl.Controls.Add(_nameEdit)
        _layoutControl.Controls.Add(_optionsSettings)
        _layoutControl.Controls.Add(_widthSpin)
        _layoutControl.Controls.Add(_startTrackBar)
        _layoutControl.Controls.Add(_heightSpin)
        _layoutControl.Controls.Add(_endTrackBar)
        _layoutControl.Controls.Add(_countSpin)
        _layoutControl.Controls.Add(_lengthBytesEdit)
        _layoutControl.Controls.Add(_hashCombo)
        _layoutControl.Controls.Add(_hexView)
        _layoutControl.Controls.Add(_progressBar)
        _layoutControl.Controls.Add(_blocksDoneEdit)
        _layoutControl.Controls.Add(_progressPanel)
        _layoutControl.Dock = DockStyle.Fill
        _layoutControl.Name = "_layoutControl"
        _layoutControl.Root = _layoutRoot
        _layoutControl.Text = "_layoutControl"
        '
        ' _layoutRoot
        '
        _layoutRoot.GroupBordersVisible = False
        _layoutRoot.Items.AddRange(New BaseLayoutItem() {_topSpacer, _viewSettingsItem, _pathItem, _nameItem, _optionsItem, _optionsSpacer, _widthItem, _startTrackBarItem, _heightItem, _endTrackBarItem, _sizeSpacer, _countItem, _countSpacer, _lengthBytesItem, _hashItem, _labelSpacer, _hexViewItem, _progressBarItem, _blocksDoneItem, _progressPanelItem})
        _layoutRoot.Name = "_layoutRoot"
        _layoutRoot.TextVisible = False
        '
        ' _viewSettings
        '
        _viewSettings.Location = New Point(12, 20)
        _viewSettings.Name = "_viewSettings"
        _viewSettings.Size = New Size(960, 20)
        _viewSettings.Text = "Source"
        '
        ' _pathEdit
        '
        _pathEdit.Location = New Point(112, 44)
        _pathEdit.Name = "_pathEdit"
        _pathEdit.Properties.ReadOnly = True
        _pathEdit.Size = New Size(860, 20)
        '
        ' _nameEdit
        '
        _nameEdit.Location = New Point(112, 68)
        _nameEdit.Name = "_nameEdit"
        _nameEdit.Properties.ReadOnly = True
        _nameEdit.Size = New Size(860, 20)
        '
        ' _optionsSettings
        '
        _optionsSettings.Location = New Point(12, 92)
        _optionsSettings.Name = "_optionsSettings"
        _optionsSettings.Size = New Size(960, 20)
        _optionsSettings.Text = "Range of sectors"
        '
        ' _widthSpin
        '
        _widthSpin.Location = New Point(112, 136)
        _widthSpin.Name = "_widthSpin"
        _widthSpin.Size = New Size(156, 20)
        '
        ' _startTrackBar
        '
        _startTrackBar.Location = New Point(272, 124)
        _startTrackBar.Name = "_startTrackBar"
        _startTrackBar.Size = New Size(700, 45)
        '
        ' _heightSpin
        '
        _heightSpin.Location = New Point(112, 185)
        _heightSpin.Name = "_heightSpin"
        _heightSpin.Size = New Size(156, 20)
        '
        ' _endTrackBar
        '
        _endTrackBar.Location = New Point(272, 173)
        _endTrackBar.Name = "_endTrackBar"
        _endTrackBar.Size = New Size(700, 45)
        '
        ' _countSpin
        '
        _countSpin.Location = New Point(112, 230)
        _countSpin.Name = "_countSpin"
        _countSpin.Size = New Size(156, 20)
        '
        ' _lengthBytesEdit
        '
        _lengthBytesEdit.Location = New Point(392, 230)
        _lengthBytesEdit.Name = "_lengthBytesEdit"
        _lengthBytesEdit.Properties.ReadOnly = True
        _lengthBytesEdit.Size = New Size(580, 20)
        '
        ' _hashCombo
        '
        _hashCombo.Location = New Point(112, 253)
        _hashCombo.Name = "_hashCombo"
        _hashCombo.Properties.Items.AddRange(New ImageComboBoxItem() {New ImageComboBoxItem("None", HashAlgorithmKind.None), New ImageComboBoxItem("MD5", HashAlgorithmKind.MD5), New ImageComboBoxItem("SHA1", HashAlgorithmKind.SHA1), New ImageComboBoxItem("SHA256", HashAlgorithmKind.SHA256), New ImageComboBoxItem("SHA512", HashAlgorithmKind.SHA512)})
        _hashCombo.Size = New Size(156, 21)
        '
        ' _hexView
        '
        _hexView.Location = New Point(12, 278)
        _hexView.Name = "_hexView"
        _hexView.Size = New Size(960, 296)
        '
        ' _progressBar
        '
        _progressBar.Location = New Point(112, 579)
        _progressBar.Name = "_progressBar"
        _progressBar.Size = New Size(600, 18)
        '
        ' _blocksDoneEdit
        '
        _blocksDoneEdit.Location = New Point(816, 578)
        _blocksDoneEdit.Name = "_blocksDoneEdit"
        _blocksDoneEdit.Properties.ReadOnly = True
        _blocksDoneEdit.Size = New Size(156, 20)
        '
        ' _progressPanel
        '
        _progressPanel.Caption = "Loading the source"
        _progressPanel.Location = New Point(12, 602)
        _progressPanel.Name = "_progressPanel"
        _progressPanel.Size = New Size(960, 40)
        '
        ' _topSpacer
        '
        _topSpacer.Location = New Point(0, 0)
        _topSpacer.Name = "_topSpacer"
        _topSpacer.Size = New Size(964, 8)
        '
        ' _viewSettingsItem
        '
        _viewSettingsItem.Control = _viewSettings
        _viewSettingsItem.Location = New Point(0, 8)
        _viewSettingsItem.Name = "_viewSettingsItem"
        _viewSettingsItem.Size = New Size(964, 24)
        _viewSettingsItem.TextVisible = False
        '
        ' _pathItem
        '
        _pathItem.Control = _pathEdit
        _pathItem.Location = New Point(0, 32)
        _pathItem.Name = "_pathItem"
        _pathItem.Size = New Size(964, 24)
        _pathItem.Text = "Source:"
        '
        ' _nameItem
        '
        _nameItem.Control = _nameEdit
        _nameItem.Location = New Point(0, 56)
        _nameItem.Name = "_nameItem"
        _nameItem.Size = New Size(964, 24)
        _nameItem.Text = "Output file:"
        '
        ' _optionsItem
        '
        _optionsItem.Control = _optionsSettings
        _optionsItem.Location = New Point(0, 80)
        _optionsItem.Name = "_optionsItem"
        _optionsItem.Size = New Size(964, 24)
        _optionsItem.TextVisible = False
        '
        ' _optionsSpacer
        '
        _optionsSpacer.Location = New Point(0, 104)
        _optionsSpacer.Name = "_optionsSpacer"
        _optionsSpacer.Size = New Size(964, 8)
        '
        ' _widthItem
        '
        _widthItem.Control = _widthSpin
        _widthItem.Location = New Point(0, 112)
        _widthItem.Name = "_widthItem"
        _widthItem.Size = New Size(260, 49)
        _widthItem.Text = "Start (LBA):"
        '
        ' _startTrackBarItem
        '
        _startTrackBarItem.Control = _startTrackBar
        _startTrackBarItem.Location = New Point(260, 112)
        _startTrackBarItem.Name = "_startTrackBarItem"
        _startTrackBarItem.Size = New Size(704, 49)
        _startTrackBarItem.TextVisible = False
        '
        ' _heightItem
        '
        _heightItem.Control = _heightSpin
        _heightItem.Location = New Point(0, 161)
        _heightItem.Name = "_heightItem"
        _heightItem.Size = New Size(260, 49)
        _heightItem.Text = "End (LBA):"
        '
        ' _endTrackBarItem
        '
        _endTrackBarItem.Control = _endTrackBar
        _endTrackBarItem.Location = New Point(260, 161)
        _endTrackBarItem.Name = "_endTrackBarItem"
        _endTrackBarItem.Size = New Size(704, 49)
        _endTrackBarItem.TextVisible = False
        '
        ' _sizeSpacer
        '
        _sizeSpacer.Location = New Point(0, 210)
        _sizeSpacer.Name = "_sizeSpacer"
        _sizeSpacer.Size = New Size(964, 8)
        '
        ' _countItem
        '
        _countItem.Control = _countSpin
        _countItem.Location = New Point(0, 218)
        _countItem.Name = "_countItem"
        _countItem.Size = New Size(260, 24)
        _countItem.Text = "Length (LBA):"
        '
        ' _countSpacer
        '
        _countSpacer.Location = New Point(260, 218)
        _countSpacer.Name = "_countSpacer"
        _countSpacer.Size = New Size(20, 24)
        '
        ' _lengthBytesItem
        '
        _lengthBytesItem.Control = _lengthBytesEdit
        _lengthBytesItem.Location = New Point(280, 218)
        _lengthBytesItem.Name = "_lengthBytesItem"
        _lengthBytesItem.Size = New Size(684, 24)
        _lengthBytesItem.Text = "Length (bytes):"
        '
        ' _hashItem
        '
        _hashItem.Control = _hashCombo
        _hashItem.Location = New Point(0, 242)
        _hashItem.Name = "_hashItem"
        _hashItem.Size = New Size(260, 24)
        _hashItem.Text = "Hash algorithm:"
        '
        ' _labelSpacer
        '
        _labelSpacer.Location = New Point(260, 242)
        _labelSpacer.Name = "_labelSpacer"
        _labelSpacer.Size = New Size(704, 24)
        '
        ' _hexViewItem
        '
        _hexViewItem.Control = _hexView
        _hexViewItem.Location = New Point(0, 266)
        _hexViewItem.Name = "_hexViewItem"
        _hexViewItem.Size = New Size(964, 300)
        _hexViewItem.TextVisible = False
        '
        ' _progressBarItem
        '
        _progressBarItem.Control = _progressBar
        _progressBarItem.Location = New Point(0, 566)
        _progressBarItem.Name = "_progressBarItem"
        _progressBarItem.Size = New Size(704, 24)
        _progressBarItem.Text = "Progress:"
        '
        ' _blocksDoneItem
        '
        _blocksDoneItem.Control = _blocksDoneEdit
        _blocksDoneItem.Location = New Point(704, 566)
        _blocksDoneItem.Name = "_blocksDoneItem"
        _blocksDoneItem.Size = New Size(260, 24)
        _blocksDoneItem.Text = "Blocks done:"
        '
        ' _progressPanelItem
        '
        _progressPanelItem.Control = _progressPanel
        _progressPanelItem.Location = New Point(0, 590)
        _progressPanelItem.Name = "_progressPanelItem"
        _progressPanelItem.Size = New Size(964, 44)
        _progressPanelItem.TextVisible = False
        _progressPanelItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        '
        ' MainForm
        '
        Me.ClientSize = New Size(984, 661)
        Me.Controls.Add(_layoutControl)
        Me.Controls.Add(_barDockLeft)
        Me.Controls.Add(_barDockRight)
        Me.Controls.Add(_barDockBottom)
        Me.Controls.Add(_barDockTop)
        Me.Name = "MainForm"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Data dump"
        ' The handlers that have no Handles clause
        AddHandler Me.Shown, AddressOf HandleShown
        AddHandler _openItem.ItemClick, AddressOf HandleOpenImageClick
        AddHandler _openDeviceItem.ItemClick, AddressOf HandleOpenDeviceClick
        AddHandler _saveItem.ItemClick, AddressOf HandleSaveAsClick
        AddHandler _exitItem.ItemClick, AddressOf HandleExitClick
        AddHandler _onlineHelpItem.ItemClick, AddressOf HandleInfoClick
        AddHandler _widthSpin.ValueChanged, AddressOf HandleSpinValueChanged
        AddHandler _heightSpin.ValueChanged, AddressOf HandleSpinValueChanged
        AddHandler _countSpin.ValueChanged, AddressOf HandleSpinValueChanged
        AddHandler _startTrackBar.ValueChanged, AddressOf HandleStartTrackBarChanged
        AddHandler _endTrackBar.ValueChanged, AddressOf HandleEndTrackBarChanged
        CType(_barManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(_layoutControl, System.ComponentModel.ISupportInitialize).EndInit()
        _layoutControl.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private _barManager As BarManager
    Private _mainBar As Bar
    Private _statusBar As Bar
    Private _barDockTop As BarDockControl
    Private _barDockBottom As BarDockControl
    Private _barDockLeft As BarDockControl
    Private _barDockRight As BarDockControl
    Private _fileMenu As BarSubItem
    Private _openItem As BarButtonItem
    Private _saveItem As BarButtonItem
    Private _openDeviceItem As BarButtonItem
    Private _exitItem As BarButtonItem
    Private _onlineHelpItem As BarButtonItem
    Private _layoutControl As LayoutControl
    Private _layoutRoot As LayoutControlGroup
    Private _topSpacer As EmptySpaceItem
    Private _viewSettings As LabelSeparatorControl
    Private _viewSettingsItem As LayoutControlItem
    Private _pathEdit As DevExpress.XtraEditors.TextEdit
    Private _pathItem As LayoutControlItem
    Private _nameEdit As DevExpress.XtraEditors.TextEdit
    Private _nameItem As LayoutControlItem
    Private _optionsSettings As LabelSeparatorControl
    Private _optionsItem As LayoutControlItem
    Private _optionsSpacer As EmptySpaceItem
    Private _startTrackBar As DevExpress.XtraEditors.TrackBarControl
    Private _startTrackBarItem As LayoutControlItem
    Private _endTrackBar As DevExpress.XtraEditors.TrackBarControl
    Private _endTrackBarItem As LayoutControlItem
    Private _sizeSpacer As EmptySpaceItem
    Private _widthSpin As DevExpress.XtraEditors.SpinEdit
    Private _heightSpin As DevExpress.XtraEditors.SpinEdit
    Private _widthItem As LayoutControlItem
    Private _heightItem As LayoutControlItem
    Private _hexView As BorderedHexBox
    Private _hexViewItem As LayoutControlItem
    Private _countSpin As DevExpress.XtraEditors.SpinEdit
    Private _countSpacer As EmptySpaceItem
    Private _countItem As LayoutControlItem
    Private _lengthBytesEdit As DevExpress.XtraEditors.TextEdit
    Private _lengthBytesItem As LayoutControlItem
    Private _labelSpacer As EmptySpaceItem
    Private _hashCombo As DevExpress.XtraEditors.ImageComboBoxEdit
    Private _hashItem As LayoutControlItem
    Private _reader As BinaryReader
    Private _addressLength As Long
    Private _addressOffset As Long
    Private _reportTitle As String = String.Empty
    Private _endLba As Long
    Private _hashJob As FileHashJob
    Private _sourceLoader As SourceLoader
    Private _suppressEvents As Boolean
    Private _selectionLength As Long
    Private _lbaCount As Long
    Private _filePath As String
    Private _sourceType As SourceType = SourceType.None
    Private _startLba As Long
    Private _sourceStream As Stream

    ' The controls under the names the form's code uses for them
    Friend Function GetStartSpin() As DevExpress.XtraEditors.SpinEdit
        Return _widthSpin
    End Function

    Friend Function GetEndSpin() As DevExpress.XtraEditors.SpinEdit
        Return _heightSpin
    End Function

    Friend Function GetLengthSpin() As DevExpress.XtraEditors.SpinEdit
        Return _countSpin
    End Function

    Friend Function GetStartTrackBar() As DevExpress.XtraEditors.TrackBarControl
        Return _startTrackBar
    End Function

    Friend Function GetEndTrackBar() As DevExpress.XtraEditors.TrackBarControl
        Return _endTrackBar
    End Function

    Friend Function GetSourceEditor() As DevExpress.XtraEditors.TextEdit
        Return _pathEdit
    End Function

    Friend Function GetOutputEditor() As DevExpress.XtraEditors.TextEdit
        Return _nameEdit
    End Function

    Friend Function GetLengthBytesEditor() As DevExpress.XtraEditors.TextEdit
        Return _lengthBytesEdit
    End Function

    Friend Function GetHexView() As BorderedHexBox
        Return _hexView
    End Function

    Friend Function GetHashChooser() As DevExpress.XtraEditors.ImageComboBoxEdit
        Return _hashCombo
    End Function

    Friend Function GetStatusItem() As BarStaticItem
        Return _statusItem
    End Function

    Friend Function GetStartItem() As BarButtonItem
        Return _startItem
    End Function

    Friend Function GetPauseItem() As BarButtonItem
        Return _pauseItem
    End Function

    Friend Function GetStopItem() As BarButtonItem
        Return _cancelItem
    End Function

    Friend Function GetOpenFolderItem() As BarButtonItem
        Return _openFolderItem
    End Function

    Friend Function GetProgressBar() As DevExpress.XtraEditors.ProgressBarControl
        Return _progressBar
    End Function

    Friend Function GetBlocksDoneEdit() As DevExpress.XtraEditors.TextEdit
        Return _blocksDoneEdit
    End Function

    Friend Function GetProgressPanelItem() As LayoutControlItem
        Return _progressPanelItem
    End Function

    Friend Function GetProgressBarItem() As LayoutControlItem
        Return _progressBarItem
    End Function

    Friend Function GetBlocksDoneItem() As LayoutControlItem
        Return _blocksDoneItem
    End Function

    Friend Function GetTaskbarAssistant() As TaskbarAssistant
        Return _taskbar
    End Function

    Friend Function GetErrorProvider() As DXErrorProvider
        Return _errorProvider
    End Function

    Friend Function GetBarManager() As BarManager
        Return _barManager
    End Function

    Friend Function GetMainLayout() As LayoutControl
        Return _layoutControl
    End Function

    Friend Function GetSaveAsItem() As BarButtonItem
        Return _saveItem
    End Function

    Friend Function GetExitItem() As BarButtonItem
        Return _exitItem
    End Function

    Friend Function GetOnlineHelpItem() As BarButtonItem
        Return _onlineHelpItem
    End Function

    Friend Function GetOpenImageItem() As BarButtonItem
        Return _openItem
    End Function

    Friend Function GetOpenDeviceItem() As BarButtonItem
        Return _openDeviceItem
    End Function

    Friend Function GetOutputFileItem() As LayoutControlItem
        Return _nameItem
    End Function

    Friend Function GetSourceItem() As LayoutControlItem
        Return _pathItem
    End Function

    Friend Function GetStartTrackBarItem() As LayoutControlItem
        Return _startTrackBarItem
    End Function

    Friend Function GetEndTrackBarItem() As LayoutControlItem
        Return _endTrackBarItem
    End Function

    Friend Function GetStartSpinItem() As LayoutControlItem
        Return _widthItem
    End Function

    Friend Function GetEndSpinItem() As LayoutControlItem
        Return _heightItem
    End Function

    Friend Function GetHexViewItem() As LayoutControlItem
        Return _hexViewItem
    End Function

    Friend Function GetLengthSpinItem() As LayoutControlItem
        Return _countItem
    End Function

    Friend Function GetLengthBytesItem() As LayoutControlItem
        Return _lengthBytesItem
    End Function

    Friend Function GetHashAlgorithmItem() As LayoutControlItem
        Return _hashItem
    End Function
End Class
