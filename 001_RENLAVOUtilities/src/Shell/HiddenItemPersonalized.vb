' Reads a user name as a null-terminated Unicode string that follows the header of a HiddenItemId
' block. No version is checked, so every block is read this way, and any exception makes TryRead
' return False.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemPersonalized : Inherits HiddenItem

  Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
    MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
  End Sub

  Private _userName As String

  Public ReadOnly Property UserName As String
    Get
      Return _userName
    End Get
  End Property

  Public Overrides Function TryRead() As Boolean
    Try
      Using reader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
        reader.Skip(HeaderSize)
        _userName = reader.ReadNullTerminatedUnicodeString()
      End Using

      Return True

    Catch
      Return False
    End Try
  End Function

End Class
End Namespace
