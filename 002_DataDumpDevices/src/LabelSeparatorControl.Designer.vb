<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LabelSeparatorControl
    Inherits UserControl

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        L_Section = New Label()
        SuspendLayout()
        '
        ' L_Section
        '
        L_Section.AutoSize = True
        L_Section.Font = New Font("Tahoma", 12F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        L_Section.Location = New Point(0, 0)
        L_Section.Name = "L_Section"
        L_Section.Size = New Size(128, 21)
        L_Section.TabIndex = 1
        L_Section.Text = "control name"
        '
        ' Section
        '
        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(L_Section)
        Name = "Section"
        Size = New Size(550, 35)
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents L_Section As Label
End Class
