' Decodes a junction block held by a HiddenItemId and passes Id.ToString() to the base
' constructor. Version 0 yields a folder GUID read right after the header; any other version keeps
' the raw block in Data, which Json output omits while null.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemJunction : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _clsId As GuidFolder

  Public ReadOnly Property ClsId As GuidFolder
    Get
      Return _clsId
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
          Case Else
            _data = _hiddenItemId.Data
        End Select
      End Using

      Return True

    Catch
      ' Any exception while reading turns into False.
      Return False
    End Try
  End Function

End Class
End Namespace
