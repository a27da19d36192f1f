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
            Dim num As New Numerics.BigInteger(data.Reverse().Concat(New Byte(0) {}).ToArray())

            Dim sb As String = String.Empty
            While num > 0
                Dim i As Integer = CInt(num Mod 62)
                sb = Base62.Alphabet(i) & sb
                num = num / 62
            End While

            ' Empty or all-zero data gives the fixed fallback string. Leading zero bytes add
            ' nothing to the number, so Decode does not return them.
            Return If(sb.Length <> 0, sb, "EN+++0+++")
        End Function

        ''' <summary>
        ''' Decodes array of bytes.
        ''' </summary>
        ''' <param name="input">The encoded array.</param>
        ''' <returns>The decoded array of bytes.</returns>
        Public Shared Function Decode(ByVal input As String) As Byte()
            Dim num As New Numerics.BigInteger(0)
            For Each c As Char In input
                Dim index As Integer = Base62.Alphabet.IndexOf(c)
                If index < 0 Then Throw New FormatException("The input holds a character outside the base62 alphabet.")
                num = num * 62 + index
            Next

            Dim data = num.ToByteArray()
            ' ToByteArray may add a zero sign byte at the high end; it is dropped before reversing
            ' to big-endian. Example: 128 yields {&H80, &H00} and becomes {&H80}.
            If data.Last() = 0 Then
                data = data.Take(data.Length - 1).ToArray()
            End If
            Return data.Reverse().ToArray()
        End Function
    End Class
End Namespace
