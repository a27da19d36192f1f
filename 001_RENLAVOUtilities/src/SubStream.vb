Imports System.IO

''' <summary> Represents a segment of another stream. </summary>
Partial Public Class SubStream
    Inherits Stream
    ' ---------------------------------------------------------------------------
    ' --- fields
    ' ------------------------------------------------------------------------------------------

#Region "fields"
    ''' <summary> Parent stream which backs the SubStream. </summary>
    Private ReadOnly _parent As Stream

    ''' <summary> Position of the start of the SubStream. </summary>
    Private ReadOnly _start As Long

    ''' <summary> The length of the SubStream. </summary>
    Private _length As Long

    ''' <summary> The current position within the SubStream. </summary>
    Private _position As Long
#End Region

    ' ---------------------------------------------------------------------------
    ' --- constructor / destructor
    ' ------------------------------------------------------------------------------------------

#Region "constructors"
    ''' <summary> Initializes a new instance of the SubStream class. </summary>
    ''' <param name="parent"> The parent stream. </param>
    ''' <param name="startPosition"> The start position of the SubStream. </param>
    ''' <param name="length"> The length of the SubStream. </param>
    ''' <exception cref="ArgumentNullException"> if <paramref name="parent"/> is null
    '''                                           (Nothing in Visual Basic). </exception>
    ''' <exception cref="ArgumentException"> if
    ''' the <paramref name="startPosition"/>+<paramref name="length"/> is greater than the length
    ''' of the <paramref name="parent"/> stream. </exception>
    Public Sub New(parent As Stream, startPosition As Long, length As Long)
        If parent Is Nothing Then Throw New ArgumentNullException("parent")

        Me._parent = parent

        ' The parent must support Length, which streams without seeking do not.
        Me._start = startPosition
        Me._length = length

        ' Only the end of the window is compared with the parent's length, and only when this
        ' check runs; later changes to the parent's length are not tracked.
        If Me._start + Me._length > Me._parent.Length Then Throw New ArgumentException("The defined bounds of the `SubStream' exceed the length of the parent " &
                                                                                                                      "stream.")
    End Sub
#End Region

    ' ---------------------------------------------------------------------------
    ' --- properties
    ' ------------------------------------------------------------------------------------------

#Region "properties"
    ''' <summary>
    ''' Gets a value indicating whether the current stream supports reading. 
    ''' </summary>
    ''' <value>
    ''' true if the stream supports reading; otherwise, false.
    ''' </value>
    Public Overrides ReadOnly Property CanRead() As Boolean
        Get
            ' Reading and seeking mirror the parent, but writing is never offered, whatever the
            ' parent allows.
            Return Me._parent.CanRead
        End Get
    End Property

    ''' <summary> 
    ''' Gets a value indicating whether the current stream supports seeking.
    ''' </summary>
    ''' <value>
    ''' true if the stream supports seeking; otherwise, false.
    ''' </value>
    Public Overrides ReadOnly Property CanSeek() As Boolean
        Get
            Return Me._parent.CanSeek
        End Get
    End Property

    ''' <summary> 
    ''' Gets a value indicating whether the current stream supports writing.
    ''' </summary>
    ''' <value>
    ''' Returns False, because the SubStream currently doesn't support writing.
    ''' </value>
    Public Overrides ReadOnly Property CanWrite() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary> Gets the length of the stream. </summary>
    ''' <value> The length of the stream. </value>
    Public Overrides ReadOnly Property Length() As Long
        Get
            Return Me._length
        End Get
    End Property

    ''' <summary> Gets or sets the position within the stream. </summary>
    ''' <value> The position within the stream. </value>
    Public Overrides Property Position() As Long
        Get
            ' Positions are relative to the window, so 0 stands for the parent's byte at the start
            ' position given to the constructor.
            Return Me._position
        End Get
        Set
            ' Positions past Length are accepted; only negative values throw.
            If Value < 0L Then Throw New ArgumentOutOfRangeException("value",
                                                               "The property cannot be assigned a negative value.")

            Me._position = Value
        End Set
    End Property
#End Region

    ' ---------------------------------------------------------------------------
    ' --- Methods - Stream overrides
    ' ------------------------------------------------------------------------------------------

#Region "Methods - Stream overrides"
    ''' <summary>
    ''' Does nothing, because the <see cref="T:System.IO.Stream"/> used to back this object is
    ''' read-only and nothing is buffered.
    ''' </summary>
    Public Overrides Sub Flush()
    End Sub

    ''' <summary>
    ''' Reads up to <paramref name="count"/> bytes of the window from the current position and
    ''' moves the position on by the number of bytes read.
    ''' </summary>
    ''' <returns> The number of bytes read; 0 at or past the end of the window. </returns>
    Public Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
        Dim available As Long = Me._length - Me._position
        If available <= 0L Then Return 0

        Me._parent.Position = Me._start + Me._position
        Dim numRead As Integer = Me._parent.Read(buffer, offset, CInt(Math.Min(count, available)))
        Me._position += numRead
        Return numRead
    End Function

    ''' <summary>
    ''' Sets the position within the current stream.
    ''' </summary>
    ''' <param name="offset">
    ''' A byte offset relative to the <paramref name="origin"/> parameter.
    ''' </param>
    ''' <param name="origin">
    ''' A value of type <see cref="T:System.IO.SeekOrigin"/> indicating the reference
    ''' point used to obtain the new position.
    ''' </param>
    ''' <returns> The new position within the current stream. </returns>
    ''' <exception cref="ArgumentOutOfRangeException">
    ''' When the requested offset is negative.
    ''' </exception>
    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        ' Seek only moves this window's own position and never touches the parent.
        Dim realOffset As Long = offset

        If origin = SeekOrigin.Current Then
            realOffset += Me._position
        ElseIf origin = SeekOrigin.End Then
            ' End is measured from the window's length, not the parent's: with length 100,
            ' Seek(-10, End) gives 90.
            realOffset += Me._length
        End If

        ' A result before the window start throws and leaves the position unchanged; a result past
        ' the end is kept.
        If realOffset >= 0L Then
            Me._position = realOffset
        Else
            Throw New ArgumentOutOfRangeException("offset",
                                                  "Cannot seek before the beginning of the stream.")
        End If

        Return Me._position
    End Function

    ''' <summary>
    ''' A <see cref="T:System.ArgumentException"/> is thrown if the length of the <see cref="T:System.IO.Stream"/> exceeds the
    ''' size of the <see cref="T:System.IO.Stream"/> used to back this object.
    ''' </summary>
    ''' <param name="value"> The desired length of the stream in bytes. </param>
    ''' <exception cref="ArgumentException">
    ''' When the length of the stream exceeds the total
    '''     length of the SubStream.
    ''' </exception>
    Public Overrides Sub SetLength(value As Long)
        ' The window may grow or shrink as long as it stays inside the parent, and nothing is
        ' written to the parent.
        If Me._start + value > Me._parent.Length Then Throw New ArgumentException("The defined bounds of the `SubStream' exceed the length of the parent " &
                                                                                                                      "stream.")

        ' Position is not clamped, so it may end up past the new end when the window shrinks.
        Me._length = value
    End Sub

    ''' <summary>
    ''' This operation is not supported, because the <see cref="T:System.IO.Stream"/> object used to back this object is
    ''' read-only.
    ''' </summary>
    ''' <param name="buffer">
    ''' An array of bytes. This method copies <paramref name="count"/> bytes
    ''' from <paramref name="buffer"/> to the current stream.
    ''' </param>
    ''' <param name="offset">
    ''' The zero-based byte offset in <paramref name="buffer"/> at which to
    ''' begin copying bytes to the current stream.
    ''' </param>
    ''' <param name="count"> The number of bytes to be written to the current stream. </param>
    ''' <exception cref="NotSupportedException">
    ''' Any use of <see cref="Write(Byte(),System.Int32,Int32)"/>.
    ''' </exception>
    Public Overrides Sub Write(buffer As Byte(),
                               offset As Integer,
                               count As Integer)
        ' Write always throws, and CanWrite is always False to match.
        Throw New NotSupportedException("The SubStream does not support writing as it is read-only.")
    End Sub
#End Region
End Class
