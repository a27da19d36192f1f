' Declares the common file dialog COM interface so managed code can call its native methods by
' vtable slot. Declaration order is the slot order after the three IUnknown methods, so moving,
' adding or removing a member makes every later call reach the wrong native function. Show keeps
' its raw result, while every other member turns a failing result into an exception.
Imports System.Runtime.InteropServices

''' <summary>
''' COM interop does not carry base interface members into a derived vtable, so Show is
''' redeclared with Shadows to keep the base slot first.
''' </summary>
<ComImport(), Guid("42F85136-DB7E-439C-85F1-E4075D135FC8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IFileDialog
    Inherits IModalWindow

    ''' <summary>
    ''' PreserveSig returns the native HRESULT as an Integer instead of throwing. Zero is success,
    ''' and the caller must check any other value before reading results.
    ''' </summary>
    <PreserveSig>
    Shadows Function Show(<[In]()> handle As IntPtr) As Integer
    ''' <summary>
    ''' The slots follow Show in exactly this order.
    ''' </summary>
    Sub SetFileTypes(<[In]()> count As UInteger, <[In](), MarshalAs(UnmanagedType.LPArray)> items As IntPtr)
    Sub SetFileTypeIndex(<[In]()> index As UInteger)
    Sub GetFileTypeIndex(ByRef index As UInteger)
    Sub Advise(<[In](), MarshalAs(UnmanagedType.Interface)> sink As IntPtr, ByRef cookie As UInteger)
    Sub Unadvise(<[In]()> cookie As UInteger)
    Sub SetOptions(<[In]()> flags As ShellNative.FILEOPENDIALOGOPTIONS)
    Sub GetOptions(ByRef flags As ShellNative.FILEOPENDIALOGOPTIONS)
    Sub SetDefaultFolder(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem)
    Sub SetFolder(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem)
    Sub GetFolder(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem)
    Sub GetCurrentSelection(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem)
    Sub SetFileName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)
    Sub GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)
    Sub SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> title As String)
    Sub SetOkButtonLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> text As String)
    Sub SetFileNameLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)
    ''' <summary>
    ''' The marshaller wraps the returned native pointer in a managed IShellItem. Without
    ''' PreserveSig, a failing call surfaces as an exception.
    ''' </summary>
    Sub GetResult(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem)
    Sub AddPlace(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem, flags As ShellNative.FDAP)
    Sub SetDefaultExtension(<[In](), MarshalAs(UnmanagedType.LPWStr)> extension As String)
    Sub Close(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)
    Sub SetClientGuid(<[In]()> ByRef clientId As Guid)
    Sub ClearClientData()
    Sub SetFilter(<MarshalAs(UnmanagedType.Interface)> filter As IntPtr)
End Interface
