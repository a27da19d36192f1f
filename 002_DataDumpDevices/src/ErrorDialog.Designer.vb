<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class ErrorDialog
    Inherits Global.DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ErrorDialog))
        Me.HeaderPanel = New DevExpress.XtraEditors.PanelControl()
        Me.LogoImage = New DevExpress.XtraEditors.SvgImageBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.FooterPanel = New DevExpress.XtraEditors.PanelControl()
        Me.CancelDialogButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ReportMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.BarManager = New DevExpress.XtraBars.BarManager(Me.components)
        Me.TopDock = New DevExpress.XtraBars.BarDockControl()
        Me.BottomDock = New DevExpress.XtraBars.BarDockControl()
        Me.LeftDock = New DevExpress.XtraBars.BarDockControl()
        Me.RightDock = New DevExpress.XtraBars.BarDockControl()
        CType(Me.HeaderPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderPanel.SuspendLayout()
        CType(Me.LogoImage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanel.SuspendLayout()
        CType(Me.ReportMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarManager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderPanel
        '
        Me.HeaderPanel.Appearance.BackColor = System.Drawing.Color.Maroon
        Me.HeaderPanel.Appearance.Options.UseBackColor = True
        Me.HeaderPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.HeaderPanel.Controls.Add(Me.LogoImage)
        Me.HeaderPanel.Controls.Add(Me.TitleLabel)
        Me.HeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderPanel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderPanel.LookAndFeel.UseDefaultLookAndFeel = False
        Me.HeaderPanel.Name = "PanelControl1"
        Me.HeaderPanel.Size = New System.Drawing.Size(916, 60)
        Me.HeaderPanel.TabIndex = 0
        '
        'LogoImage
        '
        Me.LogoImage.BackColor = System.Drawing.Color.Transparent
        Me.LogoImage.Location = New System.Drawing.Point(13, 13)
        Me.LogoImage.LookAndFeel.UseDefaultLookAndFeel = False
        Me.LogoImage.Name = "PictureBoxIcon"
        Me.LogoImage.Size = New System.Drawing.Size(32, 32)
        Me.LogoImage.SizeMode = DevExpress.XtraEditors.SvgImageSizeMode.Squeeze
        Me.LogoImage.SvgImage = CType(resources.GetObject("PictureBoxIcon.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.LogoImage.TabIndex = 37
        Me.LogoImage.Text = "SvgImageBox1"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.Color.White
        Me.TitleLabel.Location = New System.Drawing.Point(52, 20)
        Me.TitleLabel.Name = "Label1"
        Me.TitleLabel.Size = New System.Drawing.Size(302, 18)
        Me.TitleLabel.TabIndex = 35
        Me.TitleLabel.Text = "Gib den Body des Report ein, der an Entwicklung gesendet wird."
        '
        'FooterPanel
        '
        Me.FooterPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.FooterPanel.Controls.Add(Me.CancelDialogButton)
        Me.FooterPanel.Controls.Add(Me.SaveButton)
        Me.FooterPanel.Controls.Add(Me.OkButton)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.FooterPanel.Location = New System.Drawing.Point(0, 488)
        Me.FooterPanel.Name = "PanelControl2"
        Me.FooterPanel.Size = New System.Drawing.Size(916, 50)
        Me.FooterPanel.TabIndex = 1
        '
        'CancelDialogButton
        '
        Me.CancelDialogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.Location = New System.Drawing.Point(12, 12)
        Me.CancelDialogButton.Name = "btnCancel"
        Me.CancelDialogButton.Size = New System.Drawing.Size(100, 26)
        Me.CancelDialogButton.TabIndex = 2
        Me.CancelDialogButton.Text = "Abbrechen"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(710, 12)
        Me.SaveButton.Name = "btnSave"
        Me.SaveButton.Size = New System.Drawing.Size(100, 26)
        Me.SaveButton.TabIndex = 1
        Me.SaveButton.Text = "Sichern..."
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(816, 12)
        Me.OkButton.Name = "btnAccept"
        Me.OkButton.Size = New System.Drawing.Size(88, 26)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "Accept"
        '
        'ReportMemo
        '
        Me.ReportMemo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportMemo.Location = New System.Drawing.Point(0, 60)
        Me.ReportMemo.MenuManager = Me.BarManager
        Me.ReportMemo.Name = "MemoEditLog"
        Me.ReportMemo.Properties.Appearance.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportMemo.Properties.Appearance.Options.UseFont = True
        Me.ReportMemo.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ReportMemo.Properties.ReadOnly = True
        Me.ReportMemo.Properties.UseReadOnlyAppearance = False
        Me.ReportMemo.Size = New System.Drawing.Size(916, 428)
        Me.ReportMemo.TabIndex = 2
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
        Me.TopDock.Size = New System.Drawing.Size(916, 0)
        '
        'BottomDock
        '
        Me.BottomDock.CausesValidation = False
        Me.BottomDock.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomDock.Location = New System.Drawing.Point(0, 538)
        Me.BottomDock.Manager = Me.BarManager
        Me.BottomDock.Size = New System.Drawing.Size(916, 0)
        '
        'LeftDock
        '
        Me.LeftDock.CausesValidation = False
        Me.LeftDock.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftDock.Location = New System.Drawing.Point(0, 0)
        Me.LeftDock.Manager = Me.BarManager
        Me.LeftDock.Size = New System.Drawing.Size(0, 538)
        '
        'RightDock
        '
        Me.RightDock.CausesValidation = False
        Me.RightDock.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightDock.Location = New System.Drawing.Point(916, 0)
        Me.RightDock.Manager = Me.BarManager
        Me.RightDock.Size = New System.Drawing.Size(0, 538)
        '
        'ErrorDialog
        '
        Me.AcceptButton = Me.SaveButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(916, 538)
        Me.Controls.Add(Me.ReportMemo)
        Me.Controls.Add(Me.FooterPanel)
        Me.Controls.Add(Me.HeaderPanel)
        Me.Controls.Add(Me.LeftDock)
        Me.Controls.Add(Me.RightDock)
        Me.Controls.Add(Me.BottomDock)
        Me.Controls.Add(Me.TopDock)
        Me.IconOptions.SvgImage = CType(resources.GetObject("i.IconOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.Name = "i"
        Me.Text = "DataDump"
        CType(Me.HeaderPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderPanel.ResumeLayout(False)
        Me.HeaderPanel.PerformLayout()
        CType(Me.LogoImage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanel.ResumeLayout(False)
        CType(Me.ReportMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents HeaderPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents LogoImage As DevExpress.XtraEditors.SvgImageBox
    Friend WithEvents FooterPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CancelDialogButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents TopDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BottomDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents LeftDock As DevExpress.XtraBars.BarDockControl
    Friend WithEvents RightDock As DevExpress.XtraBars.BarDockControl
End Class
