''' <summary>
''' Group box whose caption is a child label at (7, 15) that sizes itself, while the box's own Text
''' is kept empty. Setting the color or font updates both the label and the box, so child controls
''' that inherit these values match. Setting the text updates only the label.
''' </summary>
Friend NotInheritable Class CaptionGroupBox
  Inherits GroupBox

  Private _captionLabel As Label

  Public Sub New()
    MyBase.New()
    Me.Text = String.Empty

    _captionLabel = New Label()
    _captionLabel.AutoSize = True
    _captionLabel.Location = New Point(7, 15)
    Me.Controls.Add(_captionLabel)

  End Sub

  Public Function GetCaptionColor() As Color
    Return _captionLabel.ForeColor
  End Function

  Public Sub SetCaptionColor(ByVal value As Color)
    _captionLabel.ForeColor = value
    MyBase.ForeColor = value
  End Sub

  Public Function GetCaptionFont() As Font
    Return _captionLabel.Font
  End Function

  Public Sub SetCaptionFont(ByVal value As Font)
    _captionLabel.Font = value
    MyBase.Font = value
  End Sub

  Public Function GetCaptionText() As String
    Return _captionLabel.Text
  End Function

  Public Sub SetCaptionText(ByVal value As String)
    _captionLabel.Text = value
  End Sub

End Class
