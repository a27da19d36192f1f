' Reads a text fragment from a binary stream at an offset fixed at construction: ReadFrom seeks
' there, skips an 8-byte header of four 16-bit fields, and keeps the null-terminated Unicode
' string that follows for Fragment and ToString.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell

  Public Class ExtraUriData
    Implements IBinaryReadable

#Region "IBinaryReadable"

    Private ReadOnly _readFromOffset As Long
    ''' <summary>
    ''' Stays empty until ReadFrom succeeds, so Fragment and ToString return an empty string before
    ''' that.
    ''' </summary>
    Private _fragment As String = String.Empty

    Public Sub New(offset As Long)
      _readFromOffset = offset
    End Sub

    Public ReadOnly Property Fragment As String
      Get
        Return _fragment
      End Get
    End Property

    '
    ' Summary:
    '     Reads the object's data from the specified binary reader.
    '
    ' Parameters:
    '   reader:
    '     The binary reader from which to read data.
    Public Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom
      ReadFromInternal(reader, _readFromOffset)
    End Sub

#End Region


    Public Overrides Function ToString() As String
      Return _fragment
    End Function

    Private Sub ReadFromInternal(reader As BinaryReader, offsetWithinStream As Long)
      If reader Is Nothing Then
        Throw New ArgumentNullException("reader")
      End If

      ' An offset equal to the stream length passes this check, e.g. length 100 with offset 100,
      ' but the first ReadInt16 then hits the end of the stream.
      If offsetWithinStream < 0 OrElse offsetWithinStream > (reader.BaseStream.Length - 0) Then
        Throw New ArgumentOutOfRangeException("offsetWithinStream")
      End If

      Try
        ' Seeks from the start on every call, so repeated ReadFrom calls reread the same bytes.
        reader.BaseStream.Seek(offsetWithinStream, SeekOrigin.Begin)

        ' Size
        reader.ReadInt16()

        ' Version
        reader.ReadInt16()

        ' Data Signature
        reader.ReadInt16()

        ' OffsetToNextDataItem
        reader.ReadInt16()

        _fragment = reader.ReadNullTerminatedUnicodeString()

      Catch
        Throw
      End Try
    End Sub


  End Class
End Namespace
