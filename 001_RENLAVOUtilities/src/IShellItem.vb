' Declares the shell item COM interface in vtable order. The three PreserveSig methods return
' HResult, where Ok (0) is success, while GetParent and GetAttributes throw on failure.
Imports System.Runtime.InteropServices

#Region " Interfaces "

<ComImport(), Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellItem

    <PreserveSig>
    Function BindToHandler(<[In]()> pbc As IntPtr, <[In]()> ByRef bhid As Guid, <[In]()> ByRef riid As Guid, <MarshalAs(UnmanagedType.Interface), Out()> ByRef ppv As IntPtr) As HResult

    Sub GetParent(<MarshalAs(UnmanagedType.Interface), Out()> ByRef ppsi As IShellItem)

    <PreserveSig>
    Function GetDisplayName(<[In]()> sigdnName As Shell.SIGDN, <MarshalAs(UnmanagedType.LPWStr)> ByRef ppszName As String) As HResult

    ''' <summary>
    ''' The mask limits which attributes are queried, for example FOLDER Or FILESYSTEM. The result
    ''' comes back through the ByRef parameter.
    ''' </summary>
    Sub GetAttributes(<[In]()> sfgaoMask As ShellNative.SFGAOF, ByRef psfgaoAttribs As ShellNative.SFGAOF)

    <PreserveSig>
    Function Compare(<[In](), MarshalAs(UnmanagedType.Interface)> psi As IShellItem, <[In]()> hint As SICHINTF, ByRef piOrder As Integer) As HResult

End Interface

#End Region
