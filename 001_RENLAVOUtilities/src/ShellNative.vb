Imports System.Runtime.InteropServices

#Region " Shell "
''' <summary>
''' Provides the shell32 functions that create item identifiers and shell items from paths.
''' </summary>
Friend NotInheritable Class ShellNative

#Region " API Declarations "
    ''' <summary>
    ''' The HRESULT is returned as Integer. ppIdl receives a shell-allocated PIDL, which the caller
    ''' frees with ILFree.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHILCreateFromPath")>
    Friend Shared Function SHILCreateFromPath(<MarshalAs(UnmanagedType.LPWStr)> pszPath As String, ByRef ppIdl As IntPtr, ByRef rgflnOut As UInteger) As Integer
    End Function

    ''' <summary>
    ''' pidlParent and psfParent may be IntPtr.Zero when pidl is absolute.
    ''' </summary>
    <DllImport("shell32.dll", EntryPoint:="SHCreateShellItem")>
    Friend Shared Function SHCreateShellItem(pidlParent As IntPtr, psfParent As IntPtr, pidl As IntPtr, <MarshalAs(UnmanagedType.Interface)> ByRef ppsi As IShellItem2) As Integer
    End Function
#End Region

End Class
#End Region
