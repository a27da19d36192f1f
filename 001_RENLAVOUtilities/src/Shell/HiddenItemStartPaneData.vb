' Decodes a start-pane block held by a HiddenItemId. For version 0 it reads a target path and an
' identity as null-terminated Unicode strings and skips one 16-bit value between them; each field
' needs two readable bytes or the read fails. Other versions keep the raw block in Data.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemStartPaneData : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _targetPath As String
  Public ReadOnly Property TargetPath As String
    Get
      Return _targetPath
    End Get
  End Property

  Private _identity As String
  Public ReadOnly Property Identity As String
    Get
      Return _identity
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
            ' The 8 bytes after the header pick where the path starts: all zero puts it at block
            ' offset 16, anything else at 14.
            Dim offset As UInt16 = If(reader.ReadBytes(8).ContainsOnlyNullBytes, 16US, 14US)

            ' The position is absolute in the block, so it may move back over bytes just read.
            reader.BaseStream.Position = offset
            If DataFormat.Requires(reader.CanRead(2), "TargetPath", "HiddenItemStartPaneData", "HiddenItemStartPaneData.vb") Then Return False
            _targetPath = reader.ReadNullTerminatedUnicodeString()

            If DataFormat.Requires(reader.CanRead(2), "Unknown", "HiddenItemStartPaneData", "HiddenItemStartPaneData.vb") Then Return False
            reader.ReadUInt16()

            If DataFormat.Requires(reader.CanRead(2), "Identity", "HiddenItemStartPaneData", "HiddenItemStartPaneData.vb") Then Return False
            _identity = reader.ReadNullTerminatedUnicodeString()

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
