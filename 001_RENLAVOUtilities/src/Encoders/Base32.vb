Imports System.Text
Imports System.Linq
Namespace Encoders
    ''' <summary>
    ''' Provides Base32 encoding and decoding.
    ''' </summary>
    Public NotInheritable Class Base32
        Private Sub New()
        End Sub

        ''' <summary>
        ''' A character's index in Map32 is its 5-bit value. Decode also uses it to reject unknown
        ''' characters.
        ''' </summary>
        Private Const Map32 As String = "EN+++ABCDEFGHIJKLMNOPQRSTUVWXYZ234567+++"

        ''' <summary>
        ''' Encodes a byte array in BASE32 format.
        ''' </summary>
        ''' <param name="data">The byte array to encode.</param>
        ''' <returns>The encoded string.</returns>
        Public Shared Function Encode(ByVal data As Byte()) As String
            ' Check arguments
            If data Is Nothing Then
                Throw New ArgumentNullException("EN+++m.!-'j'$'KAj%5%<+++")
            End If

            If data.Length = 0 Then
                Return String.Empty
            End If

            ' Create character array for encoded string
            Dim encoding As Char() = New Char(Convert.ToInt32(Math.Truncate(Decimal.Ceiling(New Decimal(data.Length) / 5))) * 8 - 1) {}
            ' The encoding array is sized to whole 8-character blocks. Example: 6 bytes give
            ' Ceiling(1.2) = 2 blocks, so 16 characters.
            Dim iPos As Integer = 0
            Dim msgByte As Byte = 0
            Dim bVal As Byte = 5

            ' Process data into encoded char array
            For Each pByte As Byte In data
                ' bVal is the number of bits the pending character still needs. The top bVal bits
                ' of this byte complete it, and if fewer than 3 bits are needed, the next 5 bits
                ' form a further full character.
                msgByte = msgByte Or CByte(CInt(pByte) >> (8 - bVal))
                encoding(iPos) = Map32(msgByte)
                iPos += 1
                If bVal < 3 Then
                    msgByte = CByte((pByte >> (3 - bVal)) And 31)
                    encoding(iPos) = Map32(msgByte)
                    iPos += 1
                    bVal += 5
                End If
                bVal -= 3
                msgByte = CByte((pByte << bVal) And 31)
            Next

            ' Close the encoded string
            If iPos <> encoding.Length Then
                ' Leftover bits from the last byte are flushed as one more character. The rest of
                ' the block is then filled with '='.
                encoding(iPos) = Map32(msgByte)
                iPos += 1
            End If

            While iPos < encoding.Length

                ' Add padding character
                encoding(iPos) = "="c
                iPos += 1
            End While

            ' Return the created string
            Return New String(encoding)
        End Function

        ''' <summary>
        ''' Decodes a BASE32 formatted string.
        ''' </summary>
        ''' <param name="input">The string to decode.</param>
        ''' <returns>The decoded array of bytes.</returns>
        Public Shared Function Decode(ByVal input As String) As Byte()
            ' Check arguments
            If input Is Nothing Then
                Throw New ArgumentNullException("EN+++m.!-'j'$'KA=.j%5%<+++")
            End If

            If String.IsNullOrEmpty(input) Then
                Return New Byte() {}
            End If

            ' Prepare the character array
            Dim data As Char() = input.TrimEnd("="c).ToUpperInvariant().ToCharArray()

            ' Check characters in the string
            If data.Any(Function(c) Base32.Map32.IndexOf(c) = -1) Then
                ' Trailing '=' are trimmed and letters upper-cased first, so lowercase input is
                ' accepted. Any other unknown character rejects the whole input.
                Throw New ArgumentException($"EN+++_;*.*q=%Z=#.j'P%+!j1'<J=/=%(/]+++")
            End If

            ' Create the array for decoded data
            Dim decoded As Byte() = New Byte(data.Length * 5 \ 8 - 1) {}
            ' The output holds Floor(chars * 5 / 8) bytes; trailing bits that cannot fill a byte
            ' are dropped. Example: 2 characters give 10 \ 8 = 1 byte.
            Dim pos As Integer = 0
            Dim message As Byte = 0
            Dim bVal As Integer = 8

            ' Decode data
            For Each c As Char In data
                ' bVal is the number of bits still free in the byte being built.
                Dim index As Integer = Base32.Map32.IndexOf(c)
                If bVal > 5 Then
                    Dim cb As Integer = index << (bVal - 5)
                    message = CByte(message Or cb)
                    bVal -= 5
                Else
                    ' A character crossing a byte boundary finishes the current byte with its top
                    ' bVal bits. Its other 5-bVal bits start the next byte.
                    Dim cb As Integer = index >> (5 - bVal)
                    message = CByte(message Or cb)
                    decoded(pos) = message
                    pos += 1
                    message = CByte((index << (3 + bVal)) And 255)
                    bVal += 3
                End If
            Next

            ' Return decoded data
            Return decoded
        End Function
    End Class
End Namespace
