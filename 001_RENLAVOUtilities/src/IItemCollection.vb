Imports System.Runtime.InteropServices

''' <summary>
''' COM interop does not carry base interface members into a derived vtable, so QueryHandle is
''' redeclared with Shadows to keep the base slot first.
''' </summary>
<ComImport(), Guid("42F85136-DB7E-439C-85F1-E4075D135FC8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IItemCollection
    Inherits IItemBase

    <PreserveSig>
    Shadows Function QueryHandle(<[In]()> handle As IntPtr) As Integer
    ''' <summary>
    ''' The slots follow QueryHandle in exactly this order.
    ''' </summary>
    Sub SetItemAt(<[In]()> count As UInteger, <[In](), MarshalAs(UnmanagedType.LPArray)> items As IntPtr)
    Sub RemoveAt(<[In]()> index As UInteger)
    ''' <summary>
    ''' These Subs have no PreserveSig, so a failing HRESULT surfaces as a COMException.
    ''' </summary>
    Sub GetCount(ByRef count As UInteger)
    Sub Advise(<[In](), MarshalAs(UnmanagedType.Interface)> sink As IntPtr, ByRef cookie As UInteger)
    Sub SelectIndex(<[In]()> index As UInteger)
    Sub SetFlags(<[In]()> flags As ShellNative.ItemFlags)
    Sub GetFlags(ByRef flags As ShellNative.ItemFlags)
    Sub SetDefaultItem(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem2)
    Sub SetCurrentItem(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem2)
    Sub GetParent(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2)
    Sub GetSibling(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2)
    Sub SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)
    Sub GetName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)
    Sub SetDisplayName(<[In](), MarshalAs(UnmanagedType.LPWStr)> displayName As String)
    Sub SetPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> path As String)
    Sub SetLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)
    Sub GetOwner(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItem2)
    Sub CompareWith(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItem2, flags As ShellNative.CompareFlags)
    Sub SetIconPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> iconPath As String)
    ''' <summary>
    ''' UnmanagedType.Error passes the Integer as an HRESULT.
    ''' </summary>
    Sub SetError(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)
    Sub GetClassId(<[In]()> ByRef classId As Guid)
    Sub Reset()
    Sub Attach(<MarshalAs(UnmanagedType.Interface)> handle As IntPtr)
End Interface
