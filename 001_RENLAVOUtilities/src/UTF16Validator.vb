' Decodes a byte buffer once, in the constructor, as little-endian UTF-16 without a byte order
' mark, and exposes the result through read-only properties. A strict decode is tried first. If it
' throws, DecoderException is set, Value keeps only the text before the failing byte, Length holds
' the bytes kept and OriginalLength holds the full buffer size.
Imports System.Text

Public Class UTF16Validator
    Private _decoderException As Boolean
    Private _length As Int32
    Private _originalLength As Int32
    Private _value As String = String.Empty

    Public Sub New(ByVal buffer() As Byte)
        Decode(buffer)
    End Sub

    Public ReadOnly Property DecoderException As Boolean
        Get
            Return _decoderException
        End Get
    End Property

    Public ReadOnly Property Length As Int32
        Get
            Return _length
        End Get
    End Property

    Public ReadOnly Property OriginalLength As Int32
        Get
            Return _originalLength
        End Get
    End Property

    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    Private Sub Decode(ByVal buffer() As Byte)
        Try
            ' The third argument makes invalid bytes, such as a lone surrogate or an odd
            ' trailing byte, throw instead of being replaced.
            Dim strictEncoding As New UnicodeEncoding(False, False, True)
            ' Set before decoding so both lengths survive if GetString throws; a Nothing buffer
            ' throws NullReferenceException here, out of the constructor.
            _originalLength = buffer.Length
            _length = buffer.Length
            _value = strictEncoding.GetString(buffer)
        Catch ex As DecoderFallbackException
            _decoderException = True
            DecodeUntil(buffer, ex.Index)
        End Try
    End Sub

    Private Sub DecodeUntil(ByVal buffer() As Byte, ByVal index As Int32)
        If index < 0 Then
            _length = 0
            _value = String.Empty
        Else
            _length = index
            ' The kept prefix is decoded with the default, non-throwing Encoding.Unicode.
            _value = Encoding.Unicode.GetString(buffer, 0, _length)
        End If
    End Sub
End Class
