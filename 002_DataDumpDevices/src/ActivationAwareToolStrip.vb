Friend NotInheritable Class ActivationAwareToolStrip
  Inherits ToolStrip

  Private _activationSuppressed As Boolean

  Public Sub New()
    MyBase.New()
    Me._activationSuppressed = False
  End Sub

  Public Function IsActivationSuppressed() As Boolean
    Return Me._activationSuppressed
  End Function

  Public Sub SetActivationSuppressed(ByVal value As Boolean)
    Me._activationSuppressed = value
  End Sub

  Protected Overrides Sub WndProc(ByRef m As Message)

    MyBase.WndProc(m)

    ' &H21 is WM_MOUSEACTIVATE. Turning MA_ACTIVATEANDEAT (2) into MA_ACTIVATE (1) lets the first
    ' click reach an inactive window's item.
    If Me._activationSuppressed AndAlso m.Msg = &H21 AndAlso m.Result = New IntPtr(2) Then
      m.Result = New IntPtr(1)
    End If

  End Sub

End Class
