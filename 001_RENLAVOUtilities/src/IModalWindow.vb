Imports System.Runtime.InteropServices

''' <summary>
''' The base COM interface of the item collection interfaces.
''' </summary>
<ComImport(), Guid("B4DB1657-70D7-485E-8E3E-6FCB5A5C1802"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IModalWindow
    ''' <summary>
    ''' PreserveSig returns the HRESULT as Integer instead of raising COMException.
    ''' </summary>
    <PreserveSig> _
    Function Show(<[In]()> handle As IntPtr) As Integer
End Interface
