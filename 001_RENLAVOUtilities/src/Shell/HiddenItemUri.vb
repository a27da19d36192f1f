' Decodes a URI block held by a HiddenItemId. Version 0 reads a folder GUID after the header, then
' jumps to a fixed offset for a length and a null-terminated Unicode URL; other versions keep the
' raw block in Data. Any exception yields False.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemUri : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _clsId As GuidFolder

  Public ReadOnly Property ClsId As GuidFolder
    Get
      Return _clsId
    End Get
  End Property

  Private _url As String

  Public ReadOnly Property Url As String
    Get
      Return _url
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
            Dim folderId As Guid = reader.ReadGuid()
            _clsId = New GuidFolder(folderId)

            ' 0x3C is block offset 60; the 32-bit length there only gates the read, and the URL
            ' string itself starts at offset 64 and ends at its null.
            reader.BaseStream.Position = &H3CL
            Dim length = reader.ReadInt32()

            If reader.CanRead(length) = False Then
              Return False
            End If

            _url = reader.ReadNullTerminatedUnicodeString()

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
