' Presents a modal picker that lists physical disks and logical partitions in a tree and hands
' back the one the user chooses. On Load it locks customization, configures the tree, fills a
' binding list with devices and binds it as the tree's data source. On Shown it restores the
' cursor and focuses the top row. OK stores the focused row's record, which callers read through
' GetSelectedDevice after the dialog closes. Row icons come from each entry's device type.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DD.Sources.Devices

Partial Friend NotInheritable Class DeviceDialog
    Inherits XtraForm

    ''' <summary>
    ''' Holds DriveEntry items only; filled once by ListDevices and then bound to DeviceTree.
    ''' </summary>
    Private ReadOnly _list As New BindingList(Of DataDump.Devices.IDeviceInfo)

    ''' <summary>
    ''' Stays Nothing unless OK is clicked, so a cancelled dialog returns Nothing.
    ''' </summary>
    Private _selectedDevice As DataDump.Devices.IDeviceInfo

    Public Function GetSelectedDevice() As DataDump.Devices.IDeviceInfo
        Return _selectedDevice
    End Function

    Protected Overrides ReadOnly Property ShowMode As FormShowMode
        Get
            Return FormShowMode.AfterInitialization
        End Get
    End Property

    Private Sub On_Dialog_HandleCreated(sender As Object, e As EventArgs) Handles MyBase.HandleCreated
        ' Half the primary screen in each direction, e.g. 1920x1080 gives 960x540.
        Me.Size = New Size(CInt(Screen.PrimaryScreen.Bounds.Width / 2), CInt(Screen.PrimaryScreen.Bounds.Height / 2))
        Me.CenterToParent()
    End Sub

    Private Sub OnShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Cursor = Cursors.Default
        Dim focus As TreeListNode = Me.DeviceTree.GetNodeByVisibleIndex(0)
        Me.DeviceTree.SetFocusedNode(focus)
    End Sub

    Private Sub OnCancel(sender As Object, e As EventArgs) Handles CancelDialogButton.Click
        MyBase.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs) Handles OkButton.Click
        ' The focused node's data record is one of the DriveEntry objects added to _list.
        _selectedDevice = CType(Me.DeviceTree.GetDataRecordByNode(Me.DeviceTree.FocusedNode), DriveEntry)
        MyBase.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub OnGetStateImage(sender As Object, e As GetStateImageEventArgs) Handles DeviceTree.GetStateImage
        ' The auto-filter row has no data record, so it gets no state image.
        If Not DeviceTree.IsAutoFilterNode(e.Node) Then
            Dim entry As DriveEntry = TryCast(CType(sender, TreeList).GetDataRecordByNode(e.Node), DriveEntry)
            If entry IsNot Nothing Then
                ' The numeric DeviceType value indexes ImageCollection, so image order must match
                ' the enum's values.
                e.Node.StateImageIndex = CInt(entry.DeviceType)
            End If
        End If
    End Sub

    Private Sub SetupTreeListColumn()
        Try
            ' BeginUpdate batches these option changes into one repaint; EndUpdate sits in Finally
            ' so the tree is never left locked if a setting throws.
            DeviceTree.BeginUpdate()
            DeviceTree.OptionsBehavior.Editable = False
            DeviceTree.OptionsBehavior.ReadOnly = True
            DeviceTree.ColumnPanelRowHeight = 22
            DeviceTree.OptionsView.ShowFilterPanelMode = DevExpress.XtraTreeList.ShowFilterPanelMode.Never
            DeviceTree.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.None
            DeviceTree.OptionsSelection.EnableAppearanceFocusedCell = False
            DeviceTree.OptionsView.ShowHorzLines = False
            DeviceTree.OptionsView.ShowIndentAsRowStyle = True
            DeviceTree.OptionsView.ShowIndicator = False
            DeviceTree.OptionsView.ShowVertLines = False
            DeviceTree.RowHeight = 26
            DeviceTree.StateImageList = ImageCollection

        Finally
            DeviceTree.EndUpdate()
        End Try
    End Sub

    Private Sub ListDevices()

        Dim physicalDisks As List(Of Win32DiskDrive) = Win32Devices.GetDiskDrives()
        For Each diskDrive As Win32DiskDrive In physicalDisks
            ' A disk is listed only if it reports sectors, is ready and has a positive byte
            ' length.
            If diskDrive.TotalSectors > 0 Then
                Dim device As New DriveEntry(diskDrive)
                If device.IsReady Then
                    device.Bytes = PhysicalDriveInfo.GetLength(device.DeviceID)
                    If device.Bytes > 0 Then
                        _list.Add(device)
                    End If
                End If
            End If
        Next

        Dim physicalSections As List(Of Win32LogicalDiskToPartition) = Win32Devices.GetLogicalDiskToPartition()
        ' Partitions are numbered from 100 upward, counting only ready ones, so three ready
        ' partitions get 100, 101 and 102.
        Dim deviceNumber As Integer = 100
        For Each diskPartition As Win32LogicalDiskToPartition In physicalSections
            Dim device As New DriveEntry(deviceNumber, New LogicalDriveInfo(diskPartition.LogicalDisk), diskPartition)
            If device.IsReady Then
                _list.Add(device)
                deviceNumber += 1
            End If
        Next
        ' Bound after both loops so the tree picks up the complete list.
        DeviceTree.DataSource = _list
    End Sub


    Private Sub OnLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The wait cursor lasts through device enumeration and is reset in OnShown.
        Me.Cursor = Cursors.WaitCursor
        BarManager.AllowCustomization = False
        BarManager.AllowQuickCustomization = False
        LayoutControl.AllowCustomization = False
        SetupTreeListColumn()

        ListDevices()
        DeviceTree.ExpandAll()
    End Sub

End Class
