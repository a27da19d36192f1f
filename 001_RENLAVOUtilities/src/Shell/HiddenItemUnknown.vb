' Stores the raw bytes of a HiddenItemId block, size field included, in Data without decoding any
' field, passing Id.ToString() to the base constructor.
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemUnknown : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _data As Byte()

  Public ReadOnly Property Data As Byte()
    Get
      Return _data
    End Get
  End Property

  Public Overrides Function TryRead() As Boolean
    Try
      _data = _hiddenItemId.Data
      Return True
    Catch
      Return False
    End Try
  End Function

End Class
End Namespace
