''' <summary>
''' Hex view that can draw its own border in the current skin's text-border color. It reapplies skin
''' colors whenever the default look and feel changes, until it is disposed.
''' </summary>
Friend NotInheritable Class BorderedHexBox
  Inherits Be.Windows.Forms.HexBox

  ''' <summary>
  ''' Set from the skin's text-border element by ApplySkinColors and read only by the Paint handler;
  ''' light gray until a skin is first applied.
  ''' </summary>
  Private _borderColor As Color
  Private _showBorder As Boolean

  Public Sub New()
    MyBase.New()
    ' Runs on each Paint event and draws a solid frame around the client rectangle only when the
    ' custom border is enabled.
    AddHandler Paint, Sub(sender As Object, e As PaintEventArgs)
                        If Me._showBorder Then
                          Dim bounds As Rectangle = Me.ClientRectangle
                          ControlPaint.DrawBorder(e.Graphics, bounds, Me._borderColor, ButtonBorderStyle.Solid)
                        End If

                      End Sub
    Me._borderColor = Color.LightGray
    Me._showBorder = False
    ' The default look and feel is shared and outlives this control. The handler is removed on
    ' Disposed; otherwise the shared event would keep the control alive and keep recoloring it.
    AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf Me.OnLookAndFeelStyleChanged
    AddHandler Disposed, Sub(sender As Object, e As EventArgs)
                           RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf Me.OnLookAndFeelStyleChanged
                         End Sub
  End Sub

  Public Function GetShowBorder() As Boolean

    Return Me._showBorder

  End Function

  Public Sub SetShowBorder(ByVal value As Boolean)

    Me._showBorder = value

    ' The built-in border is turned off so it does not stack with the drawn frame. Setting the
    ' value back to False does not restore the earlier BorderStyle.
    If Me._showBorder Then
      Me.BorderStyle = BorderStyle.None
    End If

  End Sub

  ''' <summary>
  ''' Sets a fixed layout of 32 bytes per line, read-only, with headers, offsets and the text pane.
  ''' It then applies the current skin right away, because StyleChanged fires only on later skin
  ''' changes.
  ''' </summary>
  Public Sub ConfigureReadOnlyView()

    ' Configure Apparence
    Me.SetShowBorder(True)

    ' Configure Hex
    Me.BytesPerLine = 32
    Me.ColumnInfoVisible = True
    Me.LineInfoVisible = True
    Me.ReadOnly = True
    Me.StringViewVisible = True
    Me.VScrollBarVisible = True
    Me.UseFixedBytesPerLine = True
    Me.ApplySkinColors(DevExpress.LookAndFeel.UserLookAndFeel.Default)

  End Sub

  Private Sub OnLookAndFeelStyleChanged(ByVal sender As Object, ByVal e As EventArgs)

    ' The sender is taken to be the look and feel whose style changed, so the new skin is read
    ' from it.
    Dim lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel = sender
    Me.ApplySkinColors(lookAndFeel)

  End Sub

  Private Sub ApplySkinColors(ByVal lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel)

    Dim skin As DevExpress.Skins.Skin = DevExpress.Skins.CommonSkins.GetSkin(lookAndFeel)
    Me.BackColor = skin.Colors(StringDecoder.Decode(1691296017))
    Me.BackColorDisabled = skin.Colors(StringDecoder.Decode(1691296017))
    Me.ForeColor = skin.Colors(StringDecoder.Decode(1691296247))
    Me.InfoForeColor = skin.Colors(StringDecoder.Decode(1691296044))
    Me.SelectionBackColor = skin.Colors(StringDecoder.Decode(1691296049))
    Me.SelectionForeColor = skin.Colors(StringDecoder.Decode(1691296065))
    ' The inactive selection reuses the selection back color at alpha 75 of 255, a faint version
    ' of the active highlight.
    Me.ShadowSelectionColor = Color.FromArgb(75, skin.Colors(StringDecoder.Decode(1691296049)))

    Dim textBorder As DevExpress.Skins.SkinElement = skin(DevExpress.Skins.CommonSkins.SkinTextBorder)
    ' Only the stored color changes here; the Paint handler uses it on the next repaint.
    Me._borderColor = textBorder.Border.All

  End Sub

End Class
