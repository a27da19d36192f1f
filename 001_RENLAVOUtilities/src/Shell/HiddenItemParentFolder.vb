' Decodes a parent-folder block held by a HiddenItemId and passes Id.ToString() to the base
' constructor. Version 0 reads one 32-bit source id right after the header; any other version
' copies the raw block into Data, which Json output skips while null. Any exception during reading
' yields False.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemParentFolder : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _sourceId As UInt32
  Public ReadOnly Property SourceId As UInteger
    Get
      Return _sourceId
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
      Using reader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
        reader.Skip(HeaderSize)

        Select Case _version
          Case &H0
            _sourceId = reader.ReadUInt32()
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
