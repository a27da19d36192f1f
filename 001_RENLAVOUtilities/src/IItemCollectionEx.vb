Imports System.Runtime.InteropServices

''' <summary>
''' Every inherited member is redeclared with Shadows in base slot order, so the new methods land
''' after the inherited set.
''' </summary>
<ComImport(), Guid("D57C7288-D4AD-4768-BE02-9D969532D960"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IItemCollectionEx
    Inherits IItemCollection

    <PreserveSig>
    Shadows Function QueryHandle(<[In]()> handle As IntPtr) As Integer
    ''' <summary>
    ''' This takes the slot position of SetItemAt in IItemCollection, but passes items by reference.
    ''' </summary>
    Sub SetItemHandle(<[In]()> count As UInteger, <[In]()> ByRef items As IntPtr)
    Shadows Sub RemoveAt(<[In]()> index As UInteger)
    Shadows Sub GetCount(ByRef count As UInteger)
    Shadows Sub Advise(<[In](), MarshalAs(UnmanagedType.Interface)> sink As IntPtr, ByRef cookie As UInteger)
    Shadows Sub SelectIndex(<[In]()> index As UInteger)
    Shadows Sub SetFlags(<[In]()> flags As ShellNative.ItemFlags)
    Shadows Sub GetFlags(ByRef flags As ShellNative.ItemFlags)
    Shadows Sub SetDefaultItem(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem2)
    Shadows Sub SetCurrentItem(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem2)
    Shadows Sub GetParent(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2)
    Shadows Sub GetSibling(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2)
    Shadows Sub SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)
    Shadows Sub GetName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)
    Shadows Sub SetDisplayName(<[In](), MarshalAs(UnmanagedType.LPWStr)> displayName As String)
    Shadows Sub SetPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> path As String)
    Shadows Sub SetLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)
    Shadows Sub GetOwner(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2)
    Shadows Sub CompareWith(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem2, flags As ShellNative.CompareFlags)
    Shadows Sub SetIconPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> iconPath As String)
    Shadows Sub SetError(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)
    Shadows Sub GetClassId(<[In]()> ByRef classId As Guid)
    Shadows Sub Reset()
    Shadows Sub Attach(<MarshalAs(UnmanagedType.Interface)> handle As IntPtr)
    ''' <summary>
    ''' SetFactory and GetFactory are the only slots appended beyond the inherited set.
    ''' </summary>
    Sub SetFactory(<MarshalAs(UnmanagedType.Interface)> ByRef factory As IItemFactory)
    Sub GetFactory(<MarshalAs(UnmanagedType.Interface)> ByRef factory As IItemFactory)
End Interface
