Imports System.Runtime.InteropServices

''' <summary>
''' Every method here uses PreserveSig, so failures come back as HResult values rather than
''' exceptions.
''' </summary>
<ComImport(), Guid("B63EA76D-1F85-456F-A19C-48159EFA858B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellItemArray

    ''' <summary>
    ''' The slots follow IUnknown in exactly this declaration order, so methods here cannot be
    ''' moved, added in between or removed.
    ''' </summary>
    <PreserveSig>
    Function BindToHandler(<[In](), MarshalAs(UnmanagedType.Interface)> bindContext As IntPtr, <[In]()> ByRef handlerId As Guid, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As HResult

    ''' <summary>
    ''' The store comes back as a raw pointer in result, so the caller has to wrap it as an object
    ''' and release it.
    ''' </summary>
    <PreserveSig>
    Function GetPropertyStore(<[In]()> flags As Integer, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As HResult

    <PreserveSig>
    Function GetPropertyDescriptionList(<[In]()> ByRef keyType As IntPtr, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As HResult

    ''' <summary>
    ''' Only the bits set in mask are computed; attribFlags decides how the items' attributes are
    ''' combined into one value.
    ''' </summary>
    <PreserveSig>
    Function GetAttributes(<[In]()> attribFlags As ShellNative.SIATTRIBFLAGS, <[In]()> mask As ShellNative.SFGAOF, ByRef attributes As ShellNative.SFGAOF) As HResult

    ''' <summary>
    ''' The indices GetItemAt accepts run from 0 to count - 1; a count of 0 leaves none.
    ''' </summary>
    <PreserveSig>
    Function GetCount(ByRef count As UInteger) As HResult

    ''' <summary>
    ''' Check the returned HResult before using item.
    ''' </summary>
    <PreserveSig>
    Function GetItemAt(<[In]()> index As UInteger, <MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem) As HResult

    ''' <summary>
    ''' The enumerator also comes back as a raw pointer, not a managed object.
    ''' </summary>
    <PreserveSig>
    Function EnumItems(<MarshalAs(UnmanagedType.Interface)> ByRef enumerator As IntPtr) As HResult

End Interface
