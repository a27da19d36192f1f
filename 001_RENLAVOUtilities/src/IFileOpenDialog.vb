' Declares the open-file variant of the dialog, which adds access to several chosen items as an
' item array. The derived vtable does not pick up the base members, so every inherited slot is
' redeclared with Shadows in the same order as the base interface. That places GetResults and
' GetSelectedItems after them. The two member lists must stay in step, or calls through this
' interface reach the wrong native slot.
Imports System.Runtime.InteropServices

<ComImport(), Guid("D57C7288-D4AD-4768-BE02-9D969532D960"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IFileOpenDialog
    Inherits IFileDialog

    ''' <summary>
    ''' Declared first so that it occupies the same slot as the base Show. Its Integer result is the
    ''' raw HRESULT.
    ''' </summary>
    <PreserveSig>
    Shadows Function Show(<[In]()> handle As IntPtr) As Integer
    ''' <summary>
    ''' This takes the slot position of SetFileTypes in IFileDialog, but passes items by reference.
    ''' </summary>
    Shadows Sub SetFileTypes(<[In]()> count As UInteger, <[In]()> ByRef items As IntPtr)
    Shadows Sub SetFileTypeIndex(<[In]()> index As UInteger)
    Shadows Sub GetFileTypeIndex(ByRef index As UInteger)
    Shadows Sub Advise(<[In](), MarshalAs(UnmanagedType.Interface)> sink As IntPtr, ByRef cookie As UInteger)
    Shadows Sub Unadvise(<[In]()> cookie As UInteger)
    ''' <summary>
    ''' Options form a flags value, so members are combined with Or, for example PICKFOLDERS Or
    ''' FORCEFILESYSTEM gives &amp;H20 Or &amp;H40 = &amp;H60.
    ''' </summary>
    Shadows Sub SetOptions(<[In]()> flags As ShellNative.FILEOPENDIALOGOPTIONS)
    Shadows Sub GetOptions(ByRef flags As ShellNative.FILEOPENDIALOGOPTIONS)
    Shadows Sub SetDefaultFolder(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem)
    Shadows Sub SetFolder(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem)
    Shadows Sub GetFolder(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem)
    Shadows Sub GetCurrentSelection(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem)
    Shadows Sub SetFileName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)
    Shadows Sub GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)
    Shadows Sub SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> title As String)
    Shadows Sub SetOkButtonLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> text As String)
    Shadows Sub SetFileNameLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)
    Shadows Sub GetResult(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem)
    Shadows Sub AddPlace(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem, flags As ShellNative.FDAP)
    Shadows Sub SetDefaultExtension(<[In](), MarshalAs(UnmanagedType.LPWStr)> extension As String)
    Shadows Sub Close(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)
    Shadows Sub SetClientGuid(<[In]()> ByRef clientId As Guid)
    Shadows Sub ClearClientData()
    Shadows Sub SetFilter(<MarshalAs(UnmanagedType.Interface)> filter As IntPtr)
    ''' <summary>
    ''' GetResults and GetSelectedItems are the only slots appended beyond the inherited set.
    ''' </summary>
    Sub GetResults(<MarshalAs(UnmanagedType.Interface)> ByRef items As IShellItemArray)
    ''' <summary>
    ''' Both array getters return an IShellItemArray wrapper built by the marshaller. A failing
    ''' HRESULT becomes an exception because PreserveSig is absent.
    ''' </summary>
    Sub GetSelectedItems(<MarshalAs(UnmanagedType.Interface)> ByRef items As IShellItemArray)
End Interface
