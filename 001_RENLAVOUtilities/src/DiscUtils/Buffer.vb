' Abstract base for random-access byte buffers. Subclasses supply reading, writing, capacity and
' extent lookup. The base derives the full extent list by asking GetExtentsInRange for the whole
' capacity, clears by writing zeros and leaves Flush empty. Inheriting MarshalByRefObject lets
' instances be used by reference across application domain boundaries.
Namespace DiscUtils
Public MustInherit Class Buffer
    Inherits MarshalByRefObject
    Implements IBuffer

    Public MustOverride ReadOnly Property CanRead As Boolean Implements IBuffer.CanRead

    Public MustOverride ReadOnly Property CanWrite As Boolean Implements IBuffer.CanWrite

    Public MustOverride ReadOnly Property Capacity As Long Implements IBuffer.Capacity

    Public MustOverride Function GetExtentsInRange(ByVal start As Long, ByVal count As Long) As IEnumerable(Of StreamExtent) Implements IBuffer.GetExtentsInRange

    Public MustOverride Function Read(ByVal pos As Long, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer Implements IBuffer.Read

    Public MustOverride Sub SetCapacity(ByVal value As Long) Implements IBuffer.SetCapacity

    Public MustOverride Sub Write(ByVal pos As Long, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) Implements IBuffer.Write

    Public Overridable ReadOnly Property Extents As IEnumerable(Of StreamExtent) Implements IBuffer.Extents
        Get
            Return Me.GetExtentsInRange(0, Me.Capacity)
        End Get
    End Property

    Public Overridable Sub Clear(ByVal pos As Long, ByVal count As Integer) Implements IBuffer.Clear
        ' New Byte(count - 1) allocates count zeroed bytes; for example, Clear(10, 4) writes zeros
        ' to positions 10 through 13.
        Me.Write(pos, New Byte(count - 1) {}, 0, count)
    End Sub

    ''' <summary>
    ''' Does nothing here; subclasses override it where writes must be pushed to underlying storage.
    ''' </summary>
    Public Overridable Sub Flush() Implements IBuffer.Flush
    End Sub
End Class
End Namespace
