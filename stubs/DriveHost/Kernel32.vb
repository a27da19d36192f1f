' Stand-in for kernel32's CreateFile, DeviceIoControl and GetLastError on device paths: a device
' path opens its stand-in disk file (see StandInDisks) for reading.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32.SafeHandles

Namespace DriveHost

    Public NotInheritable Class Kernel32

        Private Const ErrorInvalidFunction As Integer = 1
        Private Const ErrorFileNotFound As Integer = 2
        Private Const IoctlDiskGetLengthInfo As UInteger = &H7405CUI

        Private Shared ReadOnly Opened As New ConditionalWeakTable(Of SafeFileHandle, String)

        <ThreadStatic>
        Private Shared _lastError As Integer

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens the device for reading, the only access the program asks for; an unknown device
        ''' gives an invalid handle and ERROR_FILE_NOT_FOUND.
        ''' </summary>
        Public Shared Function CreateFile(fileName As String, desiredAccess As UInteger, shareMode As UInteger, securityAttributes As IntPtr, creationDisposition As UInteger, flagsAndAttributes As UInteger, templateFile As IntPtr) As SafeFileHandle
            Dim file As String = StandInDisks.GetFile(fileName)
            If file Is Nothing Then
                _lastError = ErrorFileNotFound
                Return New SafeFileHandle(New IntPtr(-1), False)
            End If
            Dim stream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            ' The handle outlives this stream and is closed by its caller.
            GC.SuppressFinalize(stream)
            Opened.Add(stream.SafeFileHandle, file)
            Return stream.SafeFileHandle
        End Function

        ''' <summary>
        ''' Answers IOCTL_DISK_GET_LENGTH_INFO with the length of the file.
        ''' </summary>
        Public Shared Function DeviceIoControl(device As SafeFileHandle, ioControlCode As UInteger, inBuffer As IntPtr, inBufferSize As Integer, ByRef outBuffer As Long, outBufferSize As Integer, ByRef bytesReturned As Integer, overlapped As IntPtr) As Boolean
            Dim file As String = Nothing
            If ioControlCode <> IoctlDiskGetLengthInfo OrElse Not Opened.TryGetValue(device, file) Then
                _lastError = ErrorInvalidFunction
                Return False
            End If
            outBuffer = New FileInfo(file).Length
            bytesReturned = 8
            Return True
        End Function

        Public Shared Function GetLastError() As Integer
            Return _lastError
        End Function

    End Class

End Namespace
