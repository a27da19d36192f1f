' Parses one size-prefixed block from a binary stream: a 16-bit size, then a version word and a
' 32-bit id, after which it rewinds and copies the whole block, size field included, into Data.
' The Finally step moves the stream to the start position plus the size, so consecutive blocks can
' be read one after another.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class HiddenItemId
  Implements IBinaryTryReadable

  Private _size As UShort
  Private _version As UShort
  Private _id As HiddenId
  Private _data() As Byte

  Public ReadOnly Property Id As HiddenId
    Get
      Return _id
    End Get
  End Property

  Public ReadOnly Property Size As UShort
    Get
      Return _size
    End Get
  End Property

  Public ReadOnly Property Version As UShort
    Get
      Return _version
    End Get
  End Property

  Public ReadOnly Property Data As Byte()
    Get
      Return _data
    End Get
  End Property

  Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
    Dim startPos = reader.BaseStream.Position

    Try
      _size = reader.ReadUInt16()
      If _size <> 0 Then
        If reader.CanRead(6) Then
          ' Only the low byte of the version word is kept, so 0x0103 gives 3.
          _version = reader.ReadUInt16() And &HFFUI
          _id = CType(reader.ReadInt32(), HiddenId)

          reader.BaseStream.Position = startPos
          If Not reader.CanRead(_size) Then Return False

          _data = reader.ReadBytes(_size)

          Return True
        End If
      End If

      Return False

    Catch
      Return False
    Finally
      reader.BaseStream.Position = startPos + CLng(_size)
    End Try
  End Function

End Class
End Namespace
