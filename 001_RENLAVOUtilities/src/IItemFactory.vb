Imports System.Runtime.InteropServices

''' <summary>
''' Every method here uses PreserveSig, so failures come back as HResult values rather than
''' exceptions.
''' </summary>
<ComImport(), Guid("B63EA76D-1F85-456F-A19C-48159EFA858B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IItemFactory

    <PreserveSig>
    Function BindToHandler(<[In](), MarshalAs(UnmanagedType.Interface)> bindContext As IntPtr, <[In]()> ByRef handlerId As Guid, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As HResult

    <PreserveSig>
    Function CreateItemByIndex(<[In]()> index As Integer, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As HResult

    <PreserveSig>
    Function CreateItemFromHandle(<[In]()> ByRef handle As IntPtr, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As HResult

    <PreserveSig>
    Function ResolveItem(<[In]()> identifier As ShellNative.ItemIdentifier, <[In]()> mask As ShellNative.ItemAttributes, ByRef attributes As ShellNative.ItemAttributes) As HResult

    <PreserveSig>
    Function GetCount(ByRef count As UInteger) As HResult

    ''' <summary>
    ''' Check the returned HResult before using item.
    ''' </summary>
    <PreserveSig>
    Function GetItemAt(<[In]()> index As UInteger, <MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2) As HResult

    <PreserveSig>
    Function ReleaseItem(<MarshalAs(UnmanagedType.Interface)> ByRef handle As IntPtr) As HResult

End Interface
