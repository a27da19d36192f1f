' Wraps a block from Marshal.AllocHGlobal in a SafeHandle so that the runtime frees it with
' FreeHGlobal. The requested size is recorded because the handle alone does not carry it. A zero
' handle marks the buffer invalid, as in the instance CreateEmpty returns, so ReleaseHandle is not
' run for it.
Imports System.Runtime.ConstrainedExecution
Imports System.Runtime.InteropServices

Partial Friend NotInheritable Class SecureBuffer
    Inherits Global.System.Runtime.InteropServices.SafeHandle

    Private ReadOnly bufferSize As Integer

    <ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)>  _
    Private Sub New(ByVal pointer As IntPtr, ByVal size As Integer)
        ' The handle starts at zero and is set only after the size is stored. Passing True makes
        ' this object own the handle, so ReleaseHandle frees it.
        MyBase.New(IntPtr.Zero, True)
        bufferSize = size
        MyBase.SetHandle(pointer)
    End Sub

    ''' <summary>
    ''' An empty buffer: no memory, a zero handle and a length of 0.
    ''' </summary>
    Private Sub New()
        MyBase.New(IntPtr.Zero, True)
    End Sub

    Public Overrides ReadOnly Property IsInvalid() As Boolean
        Get
            Return IntPtr.Zero = Me.handle
        End Get
    End Property

    Public Function Length() As Integer
        Return Me.bufferSize
    End Function

    Public Shared Function Allocate(ByVal size As Integer) As SecureBuffer
        Dim pointer As IntPtr = Marshal.AllocHGlobal(size)
        Return New SecureBuffer(pointer, size)
    End Function

    Public Shared Function CreateEmpty() As SecureBuffer
        Return New SecureBuffer()
    End Function

    Protected Overrides Function ReleaseHandle() As Boolean
        Marshal.FreeHGlobal(MyBase.handle)
        Return True
    End Function
End Class
