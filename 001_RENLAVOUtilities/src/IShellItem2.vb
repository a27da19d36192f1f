Imports System.Runtime.InteropServices

#Region " Interfaces "

''' <summary>
''' Declaration order defines the vtable slots, so methods cannot be reordered or removed.
''' </summary>
<ComImport(), Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellItem2

    <PreserveSig>
    Function BindToHandler_Stub(<[In]()> pbc As IntPtr, <[In]()> ByRef bhid As Guid, <[In]()> ByRef riid As Guid, <MarshalAs(UnmanagedType.Interface), Out()> ByRef ppv As IntPtr) As HResult

    ''' <summary>
    ''' Without PreserveSig, a failing HRESULT from this method becomes a COMException.
    ''' </summary>
    Sub GetParentItem(<MarshalAs(UnmanagedType.Interface), Out()> ByRef ppsi As IShellItem2)

    <PreserveSig>
    Function GetDisplayName(<[In]()> sigdnName As Shell.SIGDN, <MarshalAs(UnmanagedType.LPWStr)> ByRef ppszName As String) As HResult

    Sub GetAttributes(<[In]()> sfgaoMask As ShellNative.ItemAttributes, ByRef psfgaoAttribs As ShellNative.ItemAttributes)

    <PreserveSig>
    Function Compare(<[In](), MarshalAs(UnmanagedType.Interface)> psi As IShellItem2, <[In]()> hint As ShellContext, ByRef piOrder As Integer) As HResult

End Interface

#End Region
