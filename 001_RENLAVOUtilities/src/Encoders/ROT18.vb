Imports System.Text

Namespace Encoders
''' <summary>
''' ROT18 is a simple caesar cipher or ROT13 encoding used for obscuring text.
''' ROT18 means "rotate 18 characters".
''' It also includes ROT5 which only handles numbers.
''' By definition, encoding a ROT18-encoded string with a second ROT18 will result in the original text.
''' </summary>
''' <remarks></remarks>
Public Class ROT18
    ''' <summary>
    ''' ROT13 encoding/decoding function. I have been told it also encodes/decodes ROT13.
    ''' </summary>
    Public Shared Function Encode(ByVal data As String) As String
        If String.IsNullOrEmpty(data) Then Return String.Empty
        ' Characters outside ASCII become '?' here, which no range below changes, so they do not
        ' survive a round trip.
        Dim sourceBuffer As Byte() = Encoding.ASCII.GetBytes(data)
        Dim upperBound As Integer = (sourceBuffer.Length - 1)
        Dim destinationBuffer As Byte() = New Byte(upperBound) {}

        ' Letters A-M and a-m move up 13 and N-Z and n-z move down 13, so 'A' 65 becomes 'N' 78
        ' and back. Digits swap by 5 the same way: '7' 55 becomes '2' 50.
        For i As Integer = 0 To upperBound
            Dim currentByte As Byte = sourceBuffer(i)
            Dim ci As Byte = currentByte

            If ((ci >= 65 AndAlso ci <= 77) OrElse (ci >= 97 AndAlso ci <= 109)) Then
                destinationBuffer(i) = (currentByte + 13)
            ElseIf ((ci >= 78 AndAlso ci <= 90) OrElse (ci >= 110 AndAlso ci <= 122)) Then
                destinationBuffer(i) = (currentByte - 13)
            ElseIf (ci >= 48 AndAlso ci <= 52) Then
                ' 0 - 4
                destinationBuffer(i) = (currentByte + 5)
            ElseIf (ci >= 53 AndAlso ci <= 57) Then
                ' 5 - 9
                destinationBuffer(i) = (currentByte - 5)
            Else
                ' Everything else, including punctuation and space, is copied unchanged.
                destinationBuffer(i) = currentByte
            End If
        Next

        Return Encoding.ASCII.GetString(destinationBuffer)
    End Function

End Class
End Namespace
