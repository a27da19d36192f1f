Imports RENLAVO.Utilities.Extensions

''' <summary>
''' Provides an encoding extensions that can validate UTF8 only.
''' </summary>
Public Class UTF8Validator

#Region " Fields "

    ''' <summary>
    ''' Specifies the UTF8 validator encoding with throw on invalid bytes behavior.
    ''' </summary>
    Private utf8encoding As System.Text.UTF8Encoding

    ''' <summary>
    ''' Specifies the DecoderFallbackException existence if was thrown.
    ''' </summary>
    Private isDecoderException As Boolean

    ''' <summary>
    ''' Specifies the counted bytes length conforms to UTF8 codepage, valid bytes only.
    ''' </summary>
    Private bytesLength As Integer

    ''' <summary>
    ''' Specifies the original bytes length.
    ''' </summary>
    Private originalBytesLength As Integer

    ''' <summary>
    ''' Specifies a generated string value by counted bytes Length.
    ''' </summary>
    Private stringValue As String

#End Region

#Region " Ctr "

    ''' <summary>
    ''' Creates a new instance of the UTF8Validator with the factory's access modifier 'Public', with <c>utf8encoding</c>, <c>isDecoderException</c>, <c>bytesLength</c>, <c>originalBytesLength</c>, and <c>stringValue</c> initialized.
    ''' </summary>
    ''' <param name="buffer">The buffer bytes to use for initializing utf8encoding, isDecoderException, bytesLength, originalBytesLength, and stringValue.</param>
    Public Sub New(buffer As Byte())
        stringValue = String.Empty
        ' A null buffer throws from buffer.Length inside the Try. Only
        ' DecoderFallbackException is caught, so the exception leaves the constructor.
        GetValidUTF8Value(buffer)
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets the value of the isDecoderException field.
    ''' </summary>
    ''' <value><c>True</c> is exception DecoderFallbackException exists; <c>false</c> otherwise.</value>
    Public ReadOnly Property DecoderException As Boolean
        Get
            Return isDecoderException
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of the bytesLength field.
    ''' </summary>
    ''' <value>The byte count valid length.</value>
    ''' <remarks>If invalid characters exists then get valid bytes length until invalid character detected. Else, get total bytes length.</remarks>
    Public ReadOnly Property Length As Integer
        Get
            Return bytesLength
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of the originalBytesLength field.
    ''' </summary>
    ''' <value>The original byte count valid length contains an invalid characters.</value>
    Public ReadOnly Property OriginalLength As Integer
        Get
            Return originalBytesLength
        End Get
    End Property

    ''' <summary>
    ''' Gets the value of the stringValue field.
    ''' </summary>
    ''' <value>The string value valid length.</value>
    ''' <remarks>If invalid characters exists then get valid string until invalid character detected. Else, get total string.</remarks>
    Public ReadOnly Property Value As String
        Get
            Return stringValue
        End Get
    End Property

#End Region

#Region "Method"

    ''' <summary>
    ''' Calculates the number of bytes produced by encoding the characters in the specified String.
    ''' </summary>
    ''' <param name="value">The string containing the set of characters to encode.</param>
    ''' <returns>The number of bytes produced by encoding the specified characters.</returns>
    Public Function GetByteCount(value As String) As Integer
        ' utf8encoding is assigned first in the decoding Try, so it exists once construction
        ' succeeds. Because it throws on invalid data, a lone surrogate in value raises
        ' EncoderFallbackException rather than being counted as a replacement.
        Return utf8encoding.GetByteCount(value)
    End Function

    ''' <summary>
    ''' Gets a valid UTF8 value by using a specified byte array. If encounter invalid byte then return the valid bytes before trailing byte.
    ''' </summary>
    ''' <param name="buffer">The bytes array to get the Value.</param>
    Private Sub GetValidUTF8Value(buffer As Byte())

        Try
            ' throwOnInvalidBytes makes GetString raise DecoderFallbackException instead of
            ' substituting U+FFFD; the Catch below relies on that to find the cut point.
            utf8encoding = New System.Text.UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)
            ' Both lengths start at the full size, and only bytesLength is reduced later. An
            ' empty buffer gives Length 0, OriginalLength 0 and an empty Value.
            originalBytesLength = buffer.Length
            bytesLength = buffer.Length

            stringValue = utf8encoding.GetString(buffer)

            ' The index is in chars, not bytes. For bytes 41 C3 A9 00 42 the null is char 2
            ' but byte 3.
            Dim idxOf0 = stringValue.IndexOf(ControlChars.NullChar)

            If idxOf0 > -1 Then

                stringValue = stringValue.Truncate(idxOf0)
                ' The byte length is recomputed by re-encoding the kept text, because
                ' multi-byte sequences make char and byte counts differ. In the example above
                ' Length becomes 3 while OriginalLength stays 5.
                bytesLength = utf8encoding.GetBytes(stringValue).Length
            End If

        Catch ex As Text.DecoderFallbackException

            ' This flag is set only on the invalid-byte path; a cut at a null char leaves it
            ' False.
            isDecoderException = True
            GetValidStringAndLengthUTF8IndexOf(buffer, ex.Index)
        End Try

    End Sub

    ''' <summary>
    ''' Gets a valid UTF8 value string by using a specified byte array and the maxIndexOf index. 
    ''' </summary>
    ''' <param name="buffer">The bytes array to get the Value.</param>
    ''' <param name="maxIndexOf">The index of the first invalid byte.</param>
    Private Sub GetValidStringAndLengthUTF8IndexOf(buffer As Byte(), maxIndexOf As Integer)

        ' A negative index gives no usable position, so nothing is treated as valid.
        If maxIndexOf < 0 Then

            bytesLength = 0
            stringValue = String.Empty
            Exit Sub
        End If

        ' Index is a byte offset, so it is both the valid length and the count to decode. For
        ' bytes 41 42 FF 43 it is 2, giving Value "AB", Length 2 and OriginalLength 4.
        bytesLength = maxIndexOf
        ' Encoding.UTF8 substitutes U+FFFD instead of throwing, so this decode cannot raise a
        ' second DecoderFallbackException.
        stringValue = Text.Encoding.UTF8.GetString(buffer, 0, bytesLength)

    End Sub

#End Region

End Class
