Imports System.ComponentModel
Imports Microsoft.Win32.SafeHandles
Imports DriveHost

Namespace Global.DD.Sources.Devices

    ''' <summary>
    ''' Opens a drive by its device path (e.g. \\.\PHYSICALDRIVE0 or \\.\C:) and reads its length.
    ''' </summary>
    Friend NotInheritable Class PhysicalDriveInfo

        Private Const GenericRead As UInteger = &H80000000UI
        Private Const FileShareReadWrite As UInteger = &H3UI
        Private Const OpenExisting As UInteger = 3
        Private Const IoctlDiskGetLengthInfo As UInteger = &H7405CUI

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The length of the drive in bytes.
        ''' </summary>
        Public Shared Function GetLength(deviceID As String) As Long
            Using handle As SafeFileHandle = Open(deviceID)
                Return GetLength(handle)
            End Using
        End Function

        ''' <summary>
        ''' Opens the drive for reading, leaving others free to read and write it.
        ''' </summary>
        Friend Shared Function Open(deviceID As String) As SafeFileHandle
            Dim handle As SafeFileHandle = Kernel32.CreateFile(deviceID, GenericRead, FileShareReadWrite, IntPtr.Zero, OpenExisting, 0, IntPtr.Zero)
            If handle.IsInvalid Then
                Throw New Win32Exception(Kernel32.GetLastError(), deviceID)
            End If
            Return handle
        End Function

        Friend Shared Function GetLength(handle As SafeFileHandle) As Long
            Dim length As Long
            Dim returned As Integer
            If Not Kernel32.DeviceIoControl(handle, IoctlDiskGetLengthInfo, IntPtr.Zero, 0, length, 8, returned, IntPtr.Zero) Then
                Throw New Win32Exception(Kernel32.GetLastError())
            End If
            Return length
        End Function

    End Class

End Namespace
