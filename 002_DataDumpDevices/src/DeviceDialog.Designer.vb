<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend NotInheritable Class DeviceDialog
    Inherits DevExpress.XtraEditors.XtraForm

    'Dialog overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeviceDialog))
        TitleLabel = New DevExpress.XtraEditors.LabelControl()
        LayoutControl = New DevExpress.XtraLayout.LayoutControl()
        DeviceTree = New DevExpress.XtraTreeList.TreeList()
        TypeColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        PathColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        SizeColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        StatusColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        ModifiedColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        AttributesColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        HiddenKeyColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        SortColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        ImageCollection = New DevExpress.Utils.SvgImageCollection(components)
        CancelDialogButton = New DevExpress.XtraEditors.SimpleButton()
        OkButton = New DevExpress.XtraEditors.SimpleButton()
        RootGroup = New DevExpress.XtraLayout.LayoutControlGroup()
        TreeItem = New DevExpress.XtraLayout.LayoutControlItem()
        LabelItem = New DevExpress.XtraLayout.LayoutControlItem()
        SpacerItem = New DevExpress.XtraLayout.EmptySpaceItem()
        CancelItem = New DevExpress.XtraLayout.LayoutControlItem()
        BottomSpaceItem = New DevExpress.XtraLayout.EmptySpaceItem()
        OkItem = New DevExpress.XtraLayout.LayoutControlItem()
        ButtonSpacerItem = New DevExpress.XtraLayout.EmptySpaceItem()
        BarManager = New DevExpress.XtraBars.BarManager(components)
        TopDock = New DevExpress.XtraBars.BarDockControl()
        BottomDock = New DevExpress.XtraBars.BarDockControl()
        LeftDock = New DevExpress.XtraBars.BarDockControl()
        RightDock = New DevExpress.XtraBars.BarDockControl()
        CType(LayoutControl, System.ComponentModel.ISupportInitialize).BeginInit()
        LayoutControl.SuspendLayout()
        CType(DeviceTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(RootGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TreeItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(LabelItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SpacerItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(CancelItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BottomSpaceItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(OkItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(ButtonSpacerItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        ' TitleLabel
        '
        TitleLabel.Appearance.Font = New System.Drawing.Font(FontsLoader.GetEinfont(), 11.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        TitleLabel.Appearance.Options.UseFont = True
        TitleLabel.Location = New Point(12, 5)
        TitleLabel.Name = "lblTitle"
        TitleLabel.Size = New Size(926, 32)
        TitleLabel.StyleController = LayoutControl
        TitleLabel.TabIndex = 41
        TitleLabel.Text = "InfoText"
        '
        ' LayoutControl
        '
        LayoutControl.Controls.Add(DeviceTree)
        LayoutControl.Controls.Add(TitleLabel)
        LayoutControl.Controls.Add(CancelDialogButton)
        LayoutControl.Controls.Add(OkButton)
        LayoutControl.Dock = DockStyle.Fill
        LayoutControl.Location = New Point(0, 0)
        LayoutControl.Name = "WarningLayoutControl"
        LayoutControl.Root = RootGroup
        LayoutControl.Size = New Size(950, 574)
        LayoutControl.TabIndex = 51
        LayoutControl.Text = "LayoutControl1"
        '
        ' DeviceTree
        '
        DeviceTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {TypeColumn, PathColumn, SizeColumn, StatusColumn, ModifiedColumn, AttributesColumn, HiddenKeyColumn, SortColumn})
        DeviceTree.Location = New Point(12, 41)
        DeviceTree.MenuManager = BarManager
        DeviceTree.Name = "FlashList"
        DeviceTree.Size = New Size(926, 481)
        DeviceTree.StateImageList = ImageCollection
        DeviceTree.TabIndex = 47
        '
        ' TypeColumn
        '
        TypeColumn.Caption = "№"
        TypeColumn.FieldName = "Drive"
        TypeColumn.Name = "DeviceNumberColumn"
        TypeColumn.Visible = True
        TypeColumn.VisibleIndex = 0
        TypeColumn.Width = 72
        '
        ' PathColumn
        '
        PathColumn.Caption = "Model"
        PathColumn.FieldName = "Identity"
        PathColumn.Name = "ModelColumn"
        PathColumn.Visible = True
        PathColumn.VisibleIndex = 1
        PathColumn.Width = 400
        '
        ' SizeColumn
        '
        SizeColumn.Caption = "Size"
        SizeColumn.FieldName = "Size"
        SizeColumn.Name = "SizeColumn"
        SizeColumn.Visible = True
        SizeColumn.VisibleIndex = 2
        SizeColumn.Width = 71
        '
        ' StatusColumn
        '
        StatusColumn.Caption = "Partitions"
        StatusColumn.FieldName = "Partitions"
        StatusColumn.Name = "PartitionsColumn"
        StatusColumn.Visible = True
        StatusColumn.VisibleIndex = 3
        StatusColumn.Width = 77
        '
        ' ModifiedColumn
        '
        ModifiedColumn.AppearanceCell.Options.UseTextOptions = True
        ModifiedColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        ModifiedColumn.Caption = "Status"
        ModifiedColumn.FieldName = "Status"
        ModifiedColumn.Name = "Status"
        ModifiedColumn.Visible = True
        ModifiedColumn.VisibleIndex = 4
        ModifiedColumn.Width = 150
        '
        ' AttributesColumn
        '
        AttributesColumn.Caption = "FlashDate"
        AttributesColumn.FieldName = "FlashDate"
        AttributesColumn.Name = "FlashDate"
        AttributesColumn.Visible = True
        AttributesColumn.VisibleIndex = 5
        AttributesColumn.Width = 129
        '
        ' HiddenKeyColumn
        '
        HiddenKeyColumn.Caption = "Flash type"
        HiddenKeyColumn.FieldName = "Unknown"
        HiddenKeyColumn.Name = "FlashType"
        HiddenKeyColumn.OptionsColumn.ShowInCustomizationForm = False
        '
        ' SortColumn
        '
        SortColumn.Caption = "DeviceType"
        SortColumn.FieldName = "DeviceType"
        SortColumn.Name = "VerificationColumn"
        SortColumn.OptionsColumn.ShowInCustomizationForm = False
        SortColumn.SortOrder = SortOrder.Ascending
        '
        ' ImageCollection
        '
        ImageCollection.ImageSize = New Size(22, 22)
        ImageCollection.Add("Multimedia card", "DD_MMC")
        ImageCollection.Add("Multimedia card", CType(resources.GetObject("IconTypeCollection.Add"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("External disk", CType(resources.GetObject("IconTypeCollection.Add1"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("Flash Drive", CType(resources.GetObject("IconTypeCollection.Add2"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("Flash Memory Card", CType(resources.GetObject("IconTypeCollection.Add3"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("Memory Stick", CType(resources.GetObject("IconTypeCollection.Add4"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("SD_CARD", "SD_CARD")
        ImageCollection.Add("Solid State Nonvolatile Drive", CType(resources.GetObject("IconTypeCollection.Add5"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("Solid State Volatile Drive", CType(resources.GetObject("IconTypeCollection.Add6"), DevExpress.Utils.Svg.SvgImage))
        ImageCollection.Add("Unknown device", CType(resources.GetObject("IconTypeCollection.Add7"), DevExpress.Utils.Svg.SvgImage))
        '
        ' CancelDialogButton
        '
        CancelDialogButton.DialogResult = DialogResult.Cancel
        CancelDialogButton.Location = New Point(842, 536)
        CancelDialogButton.Name = "CancelButton"
        CancelDialogButton.Size = New Size(96, 26)
        CancelDialogButton.StyleController = LayoutControl
        CancelDialogButton.TabIndex = 48
        CancelDialogButton.Text = "Cancel"
        '
        ' OkButton
        '
        OkButton.Location = New Point(738, 536)
        OkButton.Name = "FlashButton"
        OkButton.Size = New Size(96, 26)
        OkButton.StyleController = LayoutControl
        OkButton.TabIndex = 49
        OkButton.Text = "Flash"
        '
        ' RootGroup
        '
        RootGroup.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.True
        RootGroup.GroupBordersVisible = False
        RootGroup.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {TreeItem, LabelItem, SpacerItem, CancelItem, BottomSpaceItem, OkItem, ButtonSpacerItem})
        RootGroup.Name = "Root"
        RootGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 3, 10)
        RootGroup.Size = New Size(950, 574)
        RootGroup.TextVisible = False
        '
        ' TreeItem
        '
        TreeItem.Control = DeviceTree
        TreeItem.Location = New Point(0, 36)
        TreeItem.Name = "ItemForFlashList1"
        TreeItem.Size = New Size(930, 485)
        TreeItem.TextSize = New Size(0, 0)
        TreeItem.TextVisible = False
        '
        ' LabelItem
        '
        LabelItem.Control = TitleLabel
        LabelItem.Location = New Point(0, 0)
        LabelItem.MaxSize = New Size(0, 36)
        LabelItem.MinSize = New Size(90, 36)
        LabelItem.Name = "ItemForWarningDialog"
        LabelItem.Size = New Size(930, 36)
        LabelItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        LabelItem.TextSize = New Size(0, 0)
        LabelItem.TextVisible = False
        '
        ' SpacerItem
        '
        SpacerItem.AllowHotTrack = False
        SpacerItem.Location = New Point(0, 521)
        SpacerItem.MaxSize = New Size(0, 10)
        SpacerItem.MinSize = New Size(104, 10)
        SpacerItem.Name = "EmptySpaceItem2"
        SpacerItem.Size = New Size(930, 10)
        SpacerItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        SpacerItem.TextSize = New Size(0, 0)
        '
        ' CancelItem
        '
        CancelItem.Control = CancelDialogButton
        CancelItem.Location = New Point(830, 531)
        CancelItem.MaxSize = New Size(100, 30)
        CancelItem.MinSize = New Size(100, 30)
        CancelItem.Name = "ItemForCancelButton"
        CancelItem.Size = New Size(100, 30)
        CancelItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        CancelItem.TextSize = New Size(0, 0)
        CancelItem.TextVisible = False
        '
        ' BottomSpaceItem
        '
        BottomSpaceItem.AllowHotTrack = False
        BottomSpaceItem.Location = New Point(0, 531)
        BottomSpaceItem.MaxSize = New Size(0, 30)
        BottomSpaceItem.MinSize = New Size(10, 30)
        BottomSpaceItem.Name = "EmptySpaceItem1"
        BottomSpaceItem.Size = New Size(726, 30)
        BottomSpaceItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        BottomSpaceItem.TextSize = New Size(0, 0)
        '
        ' OkItem
        '
        OkItem.Control = OkButton
        OkItem.Location = New Point(726, 531)
        OkItem.MaxSize = New Size(100, 30)
        OkItem.MinSize = New Size(100, 30)
        OkItem.Name = "ItemForFlashButton"
        OkItem.Size = New Size(100, 30)
        OkItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        OkItem.TextSize = New Size(0, 0)
        OkItem.TextVisible = False
        '
        ' ButtonSpacerItem
        '
        ButtonSpacerItem.AllowHotTrack = False
        ButtonSpacerItem.Location = New Point(826, 531)
        ButtonSpacerItem.MaxSize = New Size(4, 0)
        ButtonSpacerItem.MinSize = New Size(4, 24)
        ButtonSpacerItem.Name = "EmptySpaceItem3"
        ButtonSpacerItem.Size = New Size(4, 30)
        ButtonSpacerItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        ButtonSpacerItem.TextSize = New Size(0, 0)
        '
        ' BarManager
        '
        BarManager.DockControls.Add(TopDock)
        BarManager.DockControls.Add(BottomDock)
        BarManager.DockControls.Add(LeftDock)
        BarManager.DockControls.Add(RightDock)
        BarManager.Form = Me
        '
        ' TopDock
        '
        TopDock.CausesValidation = False
        TopDock.Dock = DockStyle.Top
        TopDock.Location = New Point(0, 0)
        TopDock.Manager = BarManager
        TopDock.Size = New Size(950, 0)
        '
        ' BottomDock
        '
        BottomDock.CausesValidation = False
        BottomDock.Dock = DockStyle.Bottom
        BottomDock.Location = New Point(0, 574)
        BottomDock.Manager = BarManager
        BottomDock.Size = New Size(950, 0)
        '
        ' LeftDock
        '
        LeftDock.CausesValidation = False
        LeftDock.Dock = DockStyle.Left
        LeftDock.Location = New Point(0, 0)
        LeftDock.Manager = BarManager
        LeftDock.Size = New Size(0, 574)
        '
        ' RightDock
        '
        RightDock.CausesValidation = False
        RightDock.Dock = DockStyle.Right
        RightDock.Location = New Point(950, 0)
        RightDock.Manager = BarManager
        RightDock.Size = New Size(0, 574)
        '
        ' DeviceDialog
        '
        Me.AcceptButton = OkButton
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New SizeF(6.0F, 13.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = CancelDialogButton
        Me.ClientSize = New Size(950, 574)
        Me.Controls.Add(LayoutControl)
        Me.Controls.Add(LeftDock)
        Me.Controls.Add(RightDock)
        Me.Controls.Add(BottomDock)
        Me.Controls.Add(TopDock)
        Me.Font = New System.Drawing.Font(FontsLoader.GetEinfont(), 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Me.IconOptions.SvgImage = CType(resources.GetObject("FlashDialog.IconOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.MinimumSize = New Size(694, 444)
        Me.Name = "FlashDialog"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Text = "Data dump"
        CType(LayoutControl, System.ComponentModel.ISupportInitialize).EndInit()
        LayoutControl.ResumeLayout(False)
        CType(DeviceTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(RootGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TreeItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(LabelItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SpacerItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(CancelItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BottomSpaceItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(OkItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(ButtonSpacerItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BarManager, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents TitleLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LayoutControl As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents DeviceTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents CancelDialogButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RootGroup As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents TreeItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BottomSpaceItem As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LabelItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SpacerItem As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents CancelItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents OkItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ButtonSpacerItem As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents TypeColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents PathColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents SizeColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents StatusColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ModifiedColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents AttributesColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ImageCollection As DevExpress.Utils.SvgImageCollection
    Friend WithEvents HiddenKeyColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents SortColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents BarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents TopDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BottomDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents LeftDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents RightDock As DevExpress.XtraBars.BarDockControl
End Class
