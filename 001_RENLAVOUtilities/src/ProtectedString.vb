' Keeps text in unmanaged memory owned by a SecureBuffer. Callers size it with EnsureCapacity,
' reach it through GetBuffer and decode it with ReadRawString or ReadString. Dispose frees the
' memory and reverts to a shared empty buffer.
Imports System.Runtime.InteropServices

Friend NotInheritable Class ProtectedString
    Implements IDisposable

    ''' <summary>
    ''' Shared placeholder with a zero handle; because it counts as invalid, Dispose and
    ''' EnsureCapacity never dispose it.
    ''' </summary>
    Private Shared ReadOnly emptyBuffer As SecureBuffer = SecureBuffer.CreateEmpty()

    Private buffer As SecureBuffer = emptyBuffer

    Public Function GetBuffer() As SecureBuffer
        Return Me.buffer
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not buffer.IsInvalid Then
            buffer.Dispose()
            buffer = emptyBuffer
        End If
    End Sub

    Public Sub EnsureCapacity(ByVal value As Integer)
        Dim capacity As Integer = If(buffer.IsInvalid, 0, buffer.Length())
        If value <= capacity Then Return
        ' Doubles the old size unless the request is larger: size 8 with request 12 gives 16, and
        ' request 40 gives 40. The old contents are not copied into the new block.
        If capacity <> 0 Then capacity <<= 1
        If value > capacity Then capacity = value
        If Not buffer.IsInvalid Then buffer.Dispose()
        buffer = SecureBuffer.Allocate(capacity)
    End Sub

    Public Function ReadString(ByVal length As Integer) As String
        Dim text As String = ReadRawString(length)
        If Not String.IsNullOrEmpty(text) Then
            ' Skips the first character and keeps the text up to the next colon, or else up to the
            ' first NUL. A NUL at index 0 or 1, or no NUL at all, gives Nothing.
            Dim index As Integer = text.IndexOf(":"c, 1)
            If index <> -1 Then
                text = text.Substring(1, index - 1)
            Else
                index = text.IndexOf(Convert.ToChar(0))
                If index > 1 Then
                    text = text.Substring(1, index - 1)
                Else
                    text = Nothing
                End If
            End If
        End If
        Return text
    End Function

    Public Function ReadRawString(ByVal length As Integer) As String
        Dim text As String
        If length <= 0 OrElse buffer.IsInvalid Then
            text = Nothing
        Else
            If length > buffer.Length() Then length = buffer.Length()
            text = Marshal.PtrToStringUni(buffer.DangerousGetHandle(), length)
        End If
        Return text
    End Function
End Class
