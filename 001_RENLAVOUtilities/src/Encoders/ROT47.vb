Imports System.Text

Namespace Encoders
''' <summary>
''' ROT47 is the same as ROT18 but includes all 94 printable ascii characters including numbers and symbols.
''' Shifts by 47, which is the halfway point of 94.
''' By definition, encoding a ROT47-encoded string with a second ROT47 will result in the original text.
''' </summary>
''' <remarks></remarks>
Public Class ROT47
    ''' <summary>
    ''' Shift by 47, the mid-point of 94.
    ''' </summary>
    Public Shared Function Encode(ByVal data As String) As String
        If String.IsNullOrEmpty(data) Then Return String.Empty
        ' Characters outside ASCII become '?' here, so two passes return '?' rather than the
        ' original character.
        Dim sourceBuffer As Byte() = Encoding.ASCII.GetBytes(data)
        Dim upperBound As Integer = (sourceBuffer.Length - 1)
        Dim destinationBuffer As Byte() = New Byte(upperBound) {}

        For i As Integer = 0 To upperBound
            Dim currentByte As Byte = sourceBuffer(i)
            Dim cc As Byte = currentByte

            ' Only printable bytes 33 to 126 rotate; space and control bytes pass through
            ' unchanged.
            If cc >= 33 AndAlso cc <= 126 Then
                Dim newByte As Byte = CType((currentByte + 47), Byte)

                If (newByte > 126) Then
                    ' Wrap back into range: 'a' 97 + 47 = 144, and 144 - 126 + 32 = 50, which is
                    ' '2'.
                    newByte = CType(((newByte - 126) + 32), Byte)
                End If

                destinationBuffer(i) = newByte
            Else
                destinationBuffer(i) = (currentByte)
            End If
        Next

        Return Encoding.ASCII.GetString(destinationBuffer)
    End Function
End Class
End Namespace
