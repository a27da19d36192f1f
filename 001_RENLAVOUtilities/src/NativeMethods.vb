Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32.SafeHandles

''' <summary>
''' Win32 file functions of kernel32 used by the library (Windows only).
''' </summary>
Friend NotInheritable Class NativeMethods

    <DllImport("kernel32.dll", EntryPoint:="CreateFileW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Friend Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As NativeConstants.EFileAccess, ByVal dwShareMode As NativeConstants.EFileShare, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As NativeConstants.ECreationDisposition, ByVal dwFlagsAndAttributes As NativeConstants.EFileAttributes, ByVal hTemplateFile As IntPtr) As SafeFileHandle
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Friend Shared Function DeviceIoControl(ByVal hDevice As SafeFileHandle, ByVal dwIoControlCode As NativeConstants.EIoControlCode, ByVal lpInBuffer As IntPtr, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As IntPtr, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByRef lpOverlapped As NativeOverlapped) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    ''' <summary>
    ''' The error code the last of the functions above set (they are declared with SetLastError).
    ''' </summary>
    Friend Shared Function GetLastError() As Integer
        Return Marshal.GetLastWin32Error()
    End Function
End Class

''' <summary>
''' Win32 constants for the functions in <see cref="NativeMethods"/>.
''' </summary>
Friend NotInheritable Class NativeConstants

    <Flags>
    Friend Enum EFileAccess As UInteger
        GenericRead = &H80000000UI
    End Enum

    <Flags>
    Friend Enum EFileShare As UInteger
        Read = &H1
        Write = &H2
        Delete = &H4
    End Enum

    Friend Enum ECreationDisposition As UInteger
        OpenExisting = 3
    End Enum

    <Flags>
    Friend Enum EFileAttributes As UInteger
        OpenReparsePoint = &H200000
        BackupSemantics = &H2000000
    End Enum

    Friend Enum EIoControlCode As UInteger
        FsctlGetReparsePoint = &H900A8
        FsctlSetSparse = &H900C4
    End Enum
End Class
