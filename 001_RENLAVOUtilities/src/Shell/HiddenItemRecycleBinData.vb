' Decodes a recycle-bin data block held by a HiddenItemId. Blocks under 290 bytes fail at once;
' version 0 passes the reader, positioned after the header, to a RecycleDataEntry built with the
' encoding and the block size minus the header, and keeps the entry only when its TryRead
' succeeds. Other versions keep the raw block in Data; any exception yields False.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemRecycleBinData : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _recycleDataEntry As RecycleDataEntry

  Public ReadOnly Property RecycleDataEntry As RecycleDataEntry
    Get
      Return _recycleDataEntry
    End Get
  End Property

  Private _data As Byte()
  <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
  Public ReadOnly Property Data As Byte()
    Get
      Return _data
    End Get
  End Property

  Public Overrides Function TryRead() As Boolean
    Try
      If _hiddenItemId.Size < 290 Then Return False

      Using reader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
        reader.Skip(HeaderSize)
        Select Case _version
          Case &H0
            Dim entry = New RecycleDataEntry(_encoding, _hiddenItemId.Size - HeaderSize)
            If entry.TryRead(reader) Then
              _recycleDataEntry = entry
              Return True
            End If

            Return False
          Case Else
            _data = _hiddenItemId.Data
        End Select
      End Using

      Return True

    Catch
      Return False
    End Try
  End Function

End Class
End Namespace
