Imports System.Text

Namespace Encoders
    ''' <summary>
    ''' Provides base62 encoding and decoding.
    ''' </summary>
    Public NotInheritable Class Base62

        ''' <summary>
        ''' Alfabet for base62.
        ''' </summary>
        Private Shared ReadOnly Alphabet As String = "EN+++0123456789!!!!ABCDEFGHIJKLMNOPQRSTUVWXYZ!!!!!abcdefghijklmnopqrstuvwxyz+++"

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Encodes array of bytes.
        ''' </summary>
        ''' <param name="data">The byte array.</param>
        ''' <returns>The encoded array.</returns>
        Public Shared Function Encode(ByVal data As Byte()) As String
            ' BigInteger reads little-endian two's complement, so the bytes are reversed to read
            ' data as big-endian and a zero byte is appended to keep the value non-negative.
            ' Example: {&H01, &H00} is 256.
            Dim value As New Numerics.BigInteger(data.Reverse().Concat(New Byte(0) {}).ToArray())

            Dim encoded As String = String.Empty
            While value > 0
                Dim i As Integer = CInt(value Mod 62)
                encoded = Base62.Alphabet(i) & encoded
                value = value / 62
            End While

            ' Empty or all-zero data gives the fixed fallback string. Leading zero bytes add
            ' nothing to the number, so Decode does not return them.
            Return If(encoded.Length <> 0, encoded, "EN+++0+++")
        End Function

        ''' <summary>
        ''' Decodes array of bytes.
        ''' </summary>
        ''' <param name="input">The encoded array.</param>
        ''' <returns>The decoded array of bytes.</returns>
        Public Shared Function Decode(ByVal input As String) As Byte()
            Dim value As New Numerics.BigInteger(0)
            For Each c As Char In input
                Dim index As Integer = Base62.Alphabet.IndexOf(c)
                If index < 0 Then Throw New FormatException("The input holds a character outside the base62 alphabet.")
                value = value * 62 + index
            Next

            Dim data = value.ToByteArray()
            ' ToByteArray may add a zero sign byte at the high end; it is dropped before reversing
            ' to big-endian. Example: 128 yields {&H80, &H00} and becomes {&H80}.
            If data.Last() = 0 Then
                data = data.Take(data.Length - 1).ToArray()
            End If
            Return data.Reverse().ToArray()
        End Function
    End Class
End Namespace
