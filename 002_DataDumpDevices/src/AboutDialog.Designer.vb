<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AboutDialog
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutDialog))
        Me.OkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.MainLayout = New DevExpress.XtraLayout.LayoutControl()
        Me.InfoTree = New DevExpress.XtraTreeList.TreeList()
        Me.NameColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.ValueColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.BarManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.TopDock = New DevExpress.XtraBars.BarDockControl()
        Me.BottomDock = New DevExpress.XtraBars.BarDockControl()
        Me.LeftDock = New DevExpress.XtraBars.BarDockControl()
        Me.RightDock = New DevExpress.XtraBars.BarDockControl()
        Me.InfoMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.RootGroup = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.TopSpacer = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.OkButtonItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.ButtonSpacer = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.TitleItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.InfoMemoItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SeparatorItem = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.InfoTreeItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.BottomSpacer = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.SvgImages = New DevExpress.Utils.SvgImageCollection(Me.components)
        CType(Me.MainLayout, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainLayout.SuspendLayout()
        CType(Me.InfoTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RootGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopSpacer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OkButtonItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ButtonSpacer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TitleItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoMemoItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeparatorItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InfoTreeItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomSpacer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SvgImages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(496, 329)
        Me.OkButton.Name = StringDecoder.Decode(1691303316)
        Me.OkButton.Size = New System.Drawing.Size(88, 26)
        Me.OkButton.StyleController = Me.MainLayout
        Me.OkButton.TabIndex = 42
        Me.OkButton.Text = StringDecoder.Decode(1691303333)
        '
        'MainLayout
        '
        Me.MainLayout.Controls.Add(Me.InfoTree)
        Me.MainLayout.Controls.Add(Me.InfoMemo)
        Me.MainLayout.Controls.Add(Me.TitleLabel)
        Me.MainLayout.Controls.Add(Me.OkButton)
        Me.MainLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLayout.Location = New System.Drawing.Point(0, 103)
        Me.MainLayout.Name = StringDecoder.Decode(1691303356)
        Me.MainLayout.Root = Me.RootGroup
        Me.MainLayout.Size = New System.Drawing.Size(596, 367)
        Me.MainLayout.TabIndex = 43
        Me.MainLayout.Text = StringDecoder.Decode(1691303386)
        '
        'InfoTree
        '
        Me.InfoTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.NameColumn, Me.ValueColumn})
        Me.InfoTree.Font = New System.Drawing.Font(StringDecoder.Decode(1691303405), 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoTree.Location = New System.Drawing.Point(12, 38)
        Me.InfoTree.MenuManager = Me.BarManager
        Me.InfoTree.Name = StringDecoder.Decode(1691303422)
        Me.InfoTree.Size = New System.Drawing.Size(572, 208)
        Me.InfoTree.TabIndex = 45
        '
        'NameColumn
        '
        Me.NameColumn.Caption = StringDecoder.Decode(1691303168)
        Me.NameColumn.FieldName = StringDecoder.Decode(1691303198)
        Me.NameColumn.Name = StringDecoder.Decode(1691303215)
        Me.NameColumn.Visible = True
        Me.NameColumn.VisibleIndex = 0
        '
        'ValueColumn
        '
        Me.ValueColumn.Caption = StringDecoder.Decode(1691303231)
        Me.ValueColumn.FieldName = StringDecoder.Decode(1691303231)
        Me.ValueColumn.Name = StringDecoder.Decode(1691303243)
        Me.ValueColumn.Visible = True
        Me.ValueColumn.VisibleIndex = 1
        '
        'BarManager
        '
        Me.BarManager.DockControls.Add(Me.TopDock)
        Me.BarManager.DockControls.Add(Me.BottomDock)
        Me.BarManager.DockControls.Add(Me.LeftDock)
        Me.BarManager.DockControls.Add(Me.RightDock)
        Me.BarManager.Form = Me
        '
        'TopDock
        '
        Me.TopDock.CausesValidation = False
        Me.TopDock.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopDock.Location = New System.Drawing.Point(0, 0)
        Me.TopDock.Manager = Me.BarManager
        Me.TopDock.Size = New System.Drawing.Size(596, 0)
        '
        'BottomDock
        '
        Me.BottomDock.CausesValidation = False
        Me.BottomDock.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomDock.Location = New System.Drawing.Point(0, 470)
        Me.BottomDock.Manager = Me.BarManager
        Me.BottomDock.Size = New System.Drawing.Size(596, 0)
        '
        'LeftDock
        '
        Me.LeftDock.CausesValidation = False
        Me.LeftDock.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftDock.Location = New System.Drawing.Point(0, 0)
        Me.LeftDock.Manager = Me.BarManager
        Me.LeftDock.Size = New System.Drawing.Size(0, 470)
        '
        'RightDock
        '
        Me.RightDock.CausesValidation = False
        Me.RightDock.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightDock.Location = New System.Drawing.Point(596, 0)
        Me.RightDock.Manager = Me.BarManager
        Me.RightDock.Size = New System.Drawing.Size(0, 470)
        '
        'InfoMemo
        '
        Me.InfoMemo.Location = New System.Drawing.Point(12, 257)
        Me.InfoMemo.Name = StringDecoder.Decode(1691303257)
        Me.InfoMemo.Properties.Appearance.Font = New System.Drawing.Font(StringDecoder.Decode(1691303405), 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InfoMemo.Properties.Appearance.Options.UseFont = True
        Me.InfoMemo.Properties.ReadOnly = True
        Me.InfoMemo.Size = New System.Drawing.Size(572, 59)
        Me.InfoMemo.StyleController = Me.MainLayout
        Me.InfoMemo.TabIndex = 44
        '
        'TitleLabel
        '
        Me.TitleLabel.Font = New System.Drawing.Font(StringDecoder.Decode(1691303405), 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(12, 10)
        Me.TitleLabel.Name = StringDecoder.Decode(1691303266)
        Me.TitleLabel.Size = New System.Drawing.Size(400, 24)
        Me.TitleLabel.TabIndex = 43
        Me.TitleLabel.Text = StringDecoder.Decode(1691302539)
        '
        'RootGroup
        '
        Me.RootGroup.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.RootGroup.GroupBordersVisible = False
        Me.RootGroup.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.TopSpacer, Me.OkButtonItem, Me.ButtonSpacer, Me.TitleItem, Me.InfoMemoItem, Me.SeparatorItem, Me.InfoTreeItem, Me.BottomSpacer})
        Me.RootGroup.Name = StringDecoder.Decode(1691302553)
        Me.RootGroup.Padding = New DevExpress.XtraLayout.Utils.Padding(10, 10, 8, 10)
        Me.RootGroup.Size = New System.Drawing.Size(596, 367)
        Me.RootGroup.TextVisible = False
        '
        'TopSpacer
        '
        Me.TopSpacer.AllowHotTrack = False
        Me.TopSpacer.Location = New System.Drawing.Point(404, 0)
        Me.TopSpacer.Name = StringDecoder.Decode(1691302550)
        Me.TopSpacer.Size = New System.Drawing.Size(172, 28)
        Me.TopSpacer.TextSize = New System.Drawing.Size(0, 0)
        '
        'OkButtonItem
        '
        Me.OkButtonItem.Control = Me.OkButton
        Me.OkButtonItem.Location = New System.Drawing.Point(484, 319)
        Me.OkButtonItem.MaxSize = New System.Drawing.Size(92, 30)
        Me.OkButtonItem.MinSize = New System.Drawing.Size(92, 30)
        Me.OkButtonItem.Name = StringDecoder.Decode(1691302584)
        Me.OkButtonItem.Size = New System.Drawing.Size(92, 30)
        Me.OkButtonItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.OkButtonItem.TextSize = New System.Drawing.Size(0, 0)
        Me.OkButtonItem.TextVisible = False
        '
        'ButtonSpacer
        '
        Me.ButtonSpacer.AllowHotTrack = False
        Me.ButtonSpacer.Location = New System.Drawing.Point(0, 319)
        Me.ButtonSpacer.Name = StringDecoder.Decode(1691302599)
        Me.ButtonSpacer.Size = New System.Drawing.Size(484, 30)
        Me.ButtonSpacer.TextSize = New System.Drawing.Size(0, 0)
        '
        'TitleItem
        '
        Me.TitleItem.Control = Me.TitleLabel
        Me.TitleItem.Location = New System.Drawing.Point(0, 0)
        Me.TitleItem.MaxSize = New System.Drawing.Size(0, 28)
        Me.TitleItem.MinSize = New System.Drawing.Size(24, 28)
        Me.TitleItem.Name = StringDecoder.Decode(1691302633)
        Me.TitleItem.Size = New System.Drawing.Size(404, 28)
        Me.TitleItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.TitleItem.TextSize = New System.Drawing.Size(0, 0)
        Me.TitleItem.TextVisible = False
        '
        'InfoMemoItem
        '
        Me.InfoMemoItem.Control = Me.InfoMemo
        Me.InfoMemoItem.Location = New System.Drawing.Point(0, 247)
        Me.InfoMemoItem.MaxSize = New System.Drawing.Size(0, 63)
        Me.InfoMemoItem.MinSize = New System.Drawing.Size(14, 63)
        Me.InfoMemoItem.Name = StringDecoder.Decode(1691302640)
        Me.InfoMemoItem.Size = New System.Drawing.Size(576, 63)
        Me.InfoMemoItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.InfoMemoItem.TextSize = New System.Drawing.Size(0, 0)
        Me.InfoMemoItem.TextVisible = False
        '
        'SeparatorItem
        '
        Me.SeparatorItem.AllowHotTrack = False
        Me.SeparatorItem.Location = New System.Drawing.Point(0, 310)
        Me.SeparatorItem.MaxSize = New System.Drawing.Size(0, 9)
        Me.SeparatorItem.MinSize = New System.Drawing.Size(104, 9)
        Me.SeparatorItem.Name = StringDecoder.Decode(1691302431)
        Me.SeparatorItem.Size = New System.Drawing.Size(576, 9)
        Me.SeparatorItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.SeparatorItem.TextSize = New System.Drawing.Size(0, 0)
        '
        'InfoTreeItem
        '
        Me.InfoTreeItem.Control = Me.InfoTree
        Me.InfoTreeItem.Location = New System.Drawing.Point(0, 28)
        Me.InfoTreeItem.MinSize = New System.Drawing.Size(104, 24)
        Me.InfoTreeItem.Name = StringDecoder.Decode(1691302433)
        Me.InfoTreeItem.Size = New System.Drawing.Size(576, 212)
        Me.InfoTreeItem.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.InfoTreeItem.TextSize = New System.Drawing.Size(0, 0)
        Me.InfoTreeItem.TextVisible = False
        '
        'BottomSpacer
        '
        Me.BottomSpacer.AllowHotTrack = False
        Me.BottomSpacer.Location = New System.Drawing.Point(0, 240)
        Me.BottomSpacer.MaxSize = New System.Drawing.Size(0, 7)
        Me.BottomSpacer.MinSize = New System.Drawing.Size(104, 7)
        Me.BottomSpacer.Name = StringDecoder.Decode(1691302472)
        Me.BottomSpacer.Size = New System.Drawing.Size(576, 7)
        Me.BottomSpacer.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.BottomSpacer.TextSize = New System.Drawing.Size(0, 0)
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.BackColor = System.Drawing.Color.Black
        Me.LogoPictureBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.LogoPictureBox.Image = CType(resources.GetObject(StringDecoder.Decode(1691302482)), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.LogoPictureBox.Margin = New System.Windows.Forms.Padding(0)
        Me.LogoPictureBox.Name = StringDecoder.Decode(1691302525)
        Me.LogoPictureBox.Size = New System.Drawing.Size(596, 103)
        Me.LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LogoPictureBox.TabIndex = 44
        Me.LogoPictureBox.TabStop = False
        '
        'SvgImages
        '
        Me.SvgImages.Add(StringDecoder.Decode(1691302790), StringDecoder.Decode(1691302800))
        Me.SvgImages.Add(StringDecoder.Decode(1691302852), CType(resources.GetObject(StringDecoder.Decode(1691302868)), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImages.Add(StringDecoder.Decode(1691302687), CType(resources.GetObject(StringDecoder.Decode(1691302703)), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImages.Add(StringDecoder.Decode(1691302738), StringDecoder.Decode(1691302755))
        Me.SvgImages.Add(StringDecoder.Decode(1691302038), CType(resources.GetObject(StringDecoder.Decode(1691302048)), DevExpress.Utils.Svg.SvgImage))
        Me.SvgImages.Add(StringDecoder.Decode(1691302101), StringDecoder.Decode(1691302116))
        Me.SvgImages.Add(StringDecoder.Decode(1691301935), StringDecoder.Decode(1691301950))
        Me.SvgImages.Add(StringDecoder.Decode(1691301986), CType(resources.GetObject(StringDecoder.Decode(1691302012)), DevExpress.Utils.Svg.SvgImage))
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(596, 470)
        Me.ControlBox = False
        Me.Controls.Add(Me.MainLayout)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.Controls.Add(Me.LeftDock)
        Me.Controls.Add(Me.RightDock)
        Me.Controls.Add(Me.BottomDock)
        Me.Controls.Add(Me.TopDock)
        Me.Font = New System.Drawing.Font(StringDecoder.Decode(1691302305), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = StringDecoder.Decode(1691302332)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringDecoder.Decode(1691302348)
        CType(Me.MainLayout, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainLayout.ResumeLayout(False)
        CType(Me.InfoTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RootGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TopSpacer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OkButtonItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ButtonSpacer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TitleItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoMemoItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeparatorItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoTreeItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomSpacer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SvgImages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MainLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents RootGroup As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents TopSpacer As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents InfoMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents OkButtonItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ButtonSpacer As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents TitleItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents InfoMemoItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SeparatorItem As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents InfoTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents InfoTreeItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents NameColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents ValueColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents BottomSpacer As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents SvgImages As DevExpress.Utils.SvgImageCollection
    Friend WithEvents BarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents TopDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BottomDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents LeftDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents RightDock As DevExpress.XtraBars.BarDockControl
End Class
