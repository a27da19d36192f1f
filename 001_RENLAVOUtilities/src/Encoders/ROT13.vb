Imports System
Namespace Encoders
    ''' <summary>
    ''' Provides the ROT13 encoding/decoding methods.
    ''' </summary>
    Public Class ROT13
        ''' <summary>
        ''' Encodes the data as Caesar-shift cipher based on thirteen positions.
        ''' </summary>
        ''' <param name="data">UTF-8 plain text.</param>
        ''' <returns>ASCII cipher.</returns>
        Public Shared Function Encode(ByVal data As String) As String
            ' Both Nothing and an empty string give String.Empty, never Nothing.
            If String.IsNullOrEmpty(data) Then
                Return String.Empty
            End If
            ' ASCII encoding turns every non-ASCII character into '?', so such characters do not
            ' survive.
            Dim chars As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
            Dim result(chars.Length - 1) As Byte
            For counter As Integer = 0 To chars.Length - 1 Step 1
                Dim letter As Byte = chars(counter)
                ' A-M and a-m move up 13 and N-Z and n-z move down 13, so applying Encode twice
                ' restores the text. Example: 'A' (65) becomes 'N' (78).
                Select Case letter
                    Case 65 To 77,
                         97 To 109
                        'shift by 13 forward'
                        result(counter) = CByte(letter + 13)
                    Case 78 To 90,
                         110 To 122
                        'shift by 13 back'
                        result(counter) = CByte(letter - 13)
                    Case Else
                        'skip the symbol'
                        result(counter) = letter
                End Select
            Next
            Return System.Text.Encoding.ASCII.GetString(result)
        End Function
    End Class
End Namespace
