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
    Friend Shared Function SHCreateShellItem(pidlParent As IntPtr, psfParent As IntPtr, pidl As IntPtr, <MarshalAs(UnmanagedType.Interface)> ByRef ppsi As IShellItem) As Integer
    End Function
#End Region

#Region " Enums "
    ''' <summary>
    ''' The options of the file dialog (FOS_ values).
    ''' </summary>
    <Flags>
    Friend Enum FILEOPENDIALOGOPTIONS As UInteger
        PICKFOLDERS = &H20UI
        FORCEFILESYSTEM = &H40UI
        ALLOWMULTISELECT = &H200UI
    End Enum

    ''' <summary>
    ''' The attributes of a shell item (SFGAO_ values).
    ''' </summary>
    <Flags>
    Friend Enum SFGAOF As UInteger
        FOLDER = &H20000000UI
        FILESYSTEM = &H40000000UI
    End Enum

    ''' <summary>
    ''' Where a place is added in the file dialog (FDAP_ values).
    ''' </summary>
    Friend Enum FDAP As UInteger
        BOTTOM = 0UI
        TOP = 1UI
    End Enum

    ''' <summary>
    ''' How the attributes of several shell items are combined (SIATTRIBFLAGS_ values).
    ''' </summary>
    Friend Enum SIATTRIBFLAGS As UInteger
        [AND] = 1UI
        [OR] = 2UI
    End Enum
#End Region

End Class

''' <summary>
''' A COM result code; zero is success.
''' </summary>
Friend Enum HResult As Integer
    Ok = 0
End Enum

''' <summary>
''' How two shell items are compared (SICHINTF_ values).
''' </summary>
Friend Enum SICHINTF As UInteger
    DISPLAY = 0UI
    CANONICAL = &H10000000UI
End Enum
#End Region
