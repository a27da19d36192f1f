' Turns a Color into comma-separated alpha, red, green and blue text, such as "255,10,20,30", and
' parses that text back into a Color.
Imports System.Drawing.Color

Namespace Serialization
Public Class Convert
    Public Shared Function FromColor(ByVal value As System.Drawing.Color) As String
        Dim separator = ChrW(44).ToString()
        Dim texts As String() = New String(3) {}
        texts(0) = value.A.ToString()
        texts(1) = value.R.ToString()
        texts(2) = value.G.ToString()
        texts(3) = value.B.ToString()
        Return String.Join(separator, texts)
    End Function

    Public Shared Function ToColor(ByVal value As String) As System.Drawing.Color
        If String.IsNullOrEmpty(value) Then
            Return White
        End If

        Dim texts As String() = value.Split(New Char() {ChrW(44)})
        Dim result = White

        ' Any parse failure falls back to White: fewer than four parts, non-numeric text, or a
        ' component outside 0–255 such as "256". Parts beyond the fourth are ignored.
        Try
            result = System.Drawing.Color.FromArgb(CInt(texts(0)), CInt(texts(1)), CInt(texts(2)), CInt(texts(3)))
        Catch
            Return result
        End Try

        Return result
    End Function
End Class
End Namespace
