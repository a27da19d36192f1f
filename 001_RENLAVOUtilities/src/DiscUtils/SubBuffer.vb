Imports System.Collections.Generic

Namespace DiscUtils
    ''' <summary>
    ''' Represents a contigious subset of stream as a buffer.
    ''' </summary>
    Public Class SubBuffer
        Inherits Buffer

        ''' <summary>
        ''' Positions passed into this class are relative to _first; they become parent positions by
        ''' adding _first. The window is _length bytes long.
        ''' </summary>
        Private ReadOnly _first As Long
        Private ReadOnly _length As Long
        Private ReadOnly _parent As IBuffer

        ''' <summary>
        ''' Initializes a new instance of the SubBuffer class, wrapping an existing buffer.
        ''' </summary>
        Public Sub New(ByVal parent As IBuffer, ByVal first As Long, ByVal length As Long)
            Me._parent = parent
            Me._first = first
            Me._length = length
            ' The range is checked only here, against the parent's capacity at construction.
            ' Example: a parent of 1000 bytes accepts first 200 and length 800, but not length
            ' 801.
            If Me._first + Me._length > Me._parent.Capacity Then
                Throw New ArgumentException($"EN+++p/'^IXXXXPt7#\Y%V+++")
            End If
        End Sub

        ''' <summary>
        ''' Gets a value indicating whether the buffer can be read.
        ''' </summary>
        Public Overrides ReadOnly Property CanRead() As Boolean
            Get
                Return Me._parent.CanRead
            End Get
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the buffer can be written to.
        ''' </summary>
        Public Overrides ReadOnly Property CanWrite() As Boolean
            Get
                Return Me._parent.CanWrite
            End Get
        End Property

        ''' <summary>
        ''' Gets the capacity of this buffer (the maximum length of the data buffer, in bytes).
        ''' </summary>
        ''' <remarks>Capacity may be larger than the actual amount of data stored.</remarks>
        Public Overrides ReadOnly Property Capacity() As Long
            Get
                ' Capacity is the window length, not the parent's. A window at 200 of length 300
                ' reports 300 even if the parent holds 1000 bytes.
                Return Me._length
            End Get
        End Property

        ''' <summary>
        ''' Gets the extents that comprise the buffer.
        ''' </summary>
        Public Overrides ReadOnly Property Extents() As IEnumerable(Of StreamExtent)
            Get
                ' The whole window is asked of the parent in parent coordinates, then shifted back
                ' to window coordinates.
                Return Me.FilterAndTransformExtents(Me._parent.GetExtentsInRange(Me._first, Me._length))
            End Get
        End Property

        ''' <summary>
        ''' Flushes the internal buffers. Unwritten data is made persistent.
        ''' </summary>
        Public Overrides Sub Flush()
            Me._parent.Flush()
        End Sub

        ''' <summary>
        ''' Gets the extents that make up part or all of this buffer.
        ''' </summary>
        ''' <param name="start">The first byte in the buffer to get the extents of.</param>
        ''' <param name="count">The (maximum) number of bytes of extent to get.</param>
        ''' <returns>An enumeration of stream extents (start, length).</returns>
        ''' <remarks>If count is larger than the number of bytes available, i.e. 
        ''' (start+count) is greater than the capacity of the buffer, then the length
        ''' of the last extent returned will be truncated.</remarks>
        Public Overrides Function GetExtentsInRange(ByVal start As Long, ByVal count As Long) As IEnumerable(Of StreamExtent)
            Dim pFirst As Long = Me._first + start
            ' pEnd is an exclusive end position in the parent, clamped to the window end.
            ' Example: first 100, length 50, start 40, count 20 gives pFirst 140 and end min(160,
            ' 150) = 150, so 10 bytes are asked for.
            Dim pEnd As Long = Math.Min(pFirst + count, Me._first + Me._length)
            Return Me.FilterAndTransformExtents(Me._parent.GetExtentsInRange(pFirst, pEnd - pFirst))
        End Function

        ''' <summary>
        ''' Reads data from this buffer at a given location.
        ''' </summary>
        ''' <param name="pos">The location within this buffer to start reading, i.e. the same
        ''' position that is searched when a Stream is dereferenced.</param>
        ''' <param name="buffer">The destination array to write data to.</param>
        ''' <param name="offset">The start offset in the buffer.</param>
        ''' <param name="count">The number of bytes required.</param>
        ''' <returns>The number of bytes returned.</returns>
        ''' <remarks>Whilst this interface permits 64-bit file accesses, in practice files
        ''' on .NET are limited to 2^31 bytes in length.</remarks>
        Public Overrides Function Read(ByVal pos As Long, ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer) As Integer
            If count < 0 Then
                Throw New ArgumentOutOfRangeException("EN+++p/$a_AG*&(BC|S**+++", "EN+++p/$a_AG*&(BC|S**+++")
            ElseIf pos >= Me._length Then
                ' Reading at or past the window end returns 0 instead of throwing, which is what
                ' ends the loop in Utilities.ReadFully.
                Return 0
            End If

            ' The count is clamped to the bytes left in the window and to Int32.MaxValue so CInt
            ' cannot overflow. Example: length 50, pos 45, count 20 reads 5 bytes.
            Return Me._parent.Read(pos + Me._first, buffer, offset, CInt(Math.Min(count, Math.Min(Me._length - pos, Int32.MaxValue))))
        End Function

        ''' <summary>
        ''' Sets the capacity of this buffer (the maximum length of the data buffer, in bytes).
        ''' </summary>
        Public Overrides Sub SetCapacity(ByVal value As Long)
            ' The window size is fixed at construction, so this always throws.
            Throw New NotSupportedException($"EN+++p/%^<KXXPaT\$Xe+++")
        End Sub

        ''' <summary>
        ''' Writes data into this buffer at a given location.
        ''' </summary>
        ''' <param name="pos">The location within this buffer to write data.</param>
        ''' <param name="buffer">The data to be written.</param>
        ''' <param name="offset">The start position of data to be stored.</param>
        ''' <param name="count">The number of bytes to store.</param>
        ''' <remarks>If the buffer holds data in the range [n+1, n+count-1] but not
        ''' at locations n or n+count, then reading from n or n+count will
        ''' return zero.</remarks>
        Public Overrides Sub Write(ByVal pos As Long, ByVal buffer As Byte(), ByVal offset As Integer, ByVal count As Integer)
            ' Unlike Read, a write reaching past the window end is rejected as a whole. Nothing is
            ' passed to the parent.
            If count < 0 Then
                Throw New ArgumentOutOfRangeException("EN+++p/$a_AG*&(BC|S**+++", "EN+++p/$a_AG*&(BC|S**+++")
            ElseIf pos + count > Me._length Then
                Throw New ArgumentOutOfRangeException("EN+++p/'DP*'^*&Hb%IK*+++", "EN+++p/#IP/'$+++")
            End If
            Me._parent.Write(pos + Me._first, buffer, offset, count)
        End Sub


        Private Iterator Function FilterAndTransformExtents(ByVal extents As IEnumerable(Of StreamExtent)) As IEnumerable(Of StreamExtent)
            For Each extent In extents
                ' Extent lengths are kept; only starts are moved from parent to window
                ' coordinates.
                Yield New StreamExtent(extent.Start - Me._first, extent.Length)
            Next
        End Function
    End Class
End Namespace
