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
                                         Dim formSize As New Size(width, CInt(bounds.Height / 1.5))
                                         MyBase.Size = formSize
                                         MyBase.CenterToScreen()
                                     End Sub
        InitializeComponent()
        GetFilterSettings().ConfigureReadOnlyView()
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
    Private _closeItem As BarButtonItem
    Private _exitItem As BarButtonItem
    Private _aboutItem As BarButtonItem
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
    Private _qualityTrack As DevExpress.XtraEditors.TrackBarControl
    Private _qualityItem As LayoutControlItem
    Private _sizeTrack As DevExpress.XtraEditors.TrackBarControl
    Private _sizeItem As LayoutControlItem
    Private _sizeSpacer As EmptySpaceItem
    Private _widthSpin As DevExpress.XtraEditors.SpinEdit
    Private _heightSpin As DevExpress.XtraEditors.SpinEdit
    Private _widthItem As LayoutControlItem
    Private _heightItem As LayoutControlItem
    Private _profileSettings As BorderedHexBox
    Private _profileItem As LayoutControlItem
    Private _countSpin As DevExpress.XtraEditors.SpinEdit
    Private _countSpacer As EmptySpaceItem
    Private _countItem As LayoutControlItem
    Private _labelEdit As DevExpress.XtraEditors.TextEdit
    Private _labelItem As LayoutControlItem
    Private _labelSpacer As EmptySpaceItem
    Private _formatCombo As DevExpress.XtraEditors.ImageComboBoxEdit
    Private _formatItem As LayoutControlItem
    Private _reader As BinaryReader
    Private _addressLength As Long
    Private _addressOffset As Long
    Private _reportTitle As String = String.Empty
    Private _currentOffset As Long
    Private _importState As FileHashJob
    Private _fileIndex As SourceLoader
    Private _suppressEvents As Boolean
    Private _selectionLength As Long
    Private _byteRate As Long
    Private _filePath As String
    Private _sourceType As SourceType = SourceType.None
    Private _byteOffset As Long
    Private _sourceStream As Stream
End Class
