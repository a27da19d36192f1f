Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemNavigateMarker : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    ' When hiddenItemId is Nothing, the null-conditional passes Nothing on instead of throwing.
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _data As Byte()
  ''' <summary>
  ''' JSON output omits Data while it is Nothing, for example before TryRead succeeds.
  ''' </summary>
  <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
  Public ReadOnly Property Data As Byte()
    Get
      Return _data
    End Get
  End Property

  ''' <summary>
  ''' The block is kept whole, header included. Nothing is decoded.
  ''' </summary>
  Public Overrides Function TryRead() As Boolean
    ' Any exception while fetching the id's Data returns False and leaves _data unchanged.
    Try
      _data = _hiddenItemId.Data
      Return True
    Catch
      Return False
    End Try
  End Function

End Class
End Namespace
