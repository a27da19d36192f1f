Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' AdvancedStreamSearcher
''' </summary>
Public Class AdvancedStreamSearcher
    Private _bufferSize As Integer = 1024 * 64
    ''' <summary>
    ''' Code page 28591 (ISO-8859-1) decodes every byte to exactly one char, so a match index in the
    ''' decoded block equals a byte offset within that block.
    ''' </summary>
    Private ReadOnly _enc As Encoding = Encoding.GetEncoding(28591)
    Private ReadOnly _end As Long
    Private ReadOnly _hits As HashSet(Of Long)
    Private ReadOnly _length As Long
    Private ReadOnly _needle As Regex
    Private ReadOnly _offset As Long
    Private _position As Long = 0
    Private ReadOnly _stream As Stream
    Private _startIndex As Integer

    ''' <summary>
    ''' Initializes a new instance of the AdvancedStreamSearcher class.
    ''' </summary>
    ''' <param name="rx">The regular expression to search for in the stream.</param>
    ''' <param name="stream">The stream to search within.</param>
    ''' <param name="length">The length of the portion of the stream to search within.</param>
    ''' <param name="offset">The offset within the stream to start searching from.</param>
    ''' <exception cref="ArgumentNullException">Thrown when the expression or stream parameter is null.</exception>
    ''' <exception cref="ArgumentException">Thrown when the stream is not readable or the stream is empty or when the
    ''' offset is less than zero or greater than or equal to the length of the stream or the length is less than zero or
    ''' the sum of the offset and the length is greater than the length of the stream.</exception>
    Public Sub New(rx As Regex, stream As Stream, offset As Long, length As Long)
        If rx Is Nothing Then
            Throw New ArgumentNullException(NameOf(rx))
        End If

        If stream Is Nothing Then
            Throw New ArgumentNullException(NameOf(stream))
        End If

        If Not stream.CanRead Then
            Throw New ArgumentException("The stream is not readable.", NameOf(stream))
        End If

        ' Stream.Length here and Seek in Find both need a seekable stream.
        If stream.Length = 0 Then
            Throw New ArgumentException("The stream is empty.", NameOf(length))
        End If

        ' The offset must lie inside the stream even when length is zero; a zero length makes Find
        ' return False on its first call.
        If offset < 0 OrElse offset >= stream.Length Then
            Throw New ArgumentOutOfRangeException(NameOf(offset), "The offset is out of valid range.")
        End If

        If length < 0 OrElse offset + length > stream.Length Then
            Throw New ArgumentOutOfRangeException(NameOf(length), "The length is out of valid range.")
        End If

        _needle = rx
        _stream = stream
        _offset = offset
        _length = length
        _position = _offset
        _end = _offset + length
        _hits = New HashSet(Of Long)
    End Sub

    ''' <summary>
    ''' Gets or sets the size of buffer to use when reading data from the stream.
    ''' </summary>
    ''' <value>The size of the buffer.</value>
    Public Property BufferSize As Integer
        Get
            Return _bufferSize
        End Get
        Set(value As Integer)
            ' Takes effect from the next Find call; blocks already searched are not revisited.
            _bufferSize = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the set of hits from the search.
    ''' </summary>
    ''' <value>The hits.</value>
    Public ReadOnly Property Hits As HashSet(Of Long)
        Get
            Return _hits
        End Get
    End Property

    ''' <summary>
    ''' Gets the start index of the next value which will be added to the set of hits.
    ''' </summary>
    ''' <value>The start index.</value>
    Public ReadOnly Property StartIndex As Integer
        Get
            Return _startIndex
        End Get
    End Property

    ''' <summary>
    ''' Finds the next occurrence of the specified regular expression in the stream.
    ''' </summary>
    ''' <returns><c>true</c> if a block was searched, otherwise <c>false</c>.</returns>
    Public Function Find() As Boolean
        If _position <= _end - 1 Then
            ' The hit count before this block is searched.
            _startIndex = _hits.Count
            ' Seeking on every call means any stream position changes between calls do not affect
            ' the search.
            _stream.Seek(_position, SeekOrigin.Begin)
            ' Reading 31 bytes past the block while advancing only BufferSize makes consecutive
            ' blocks overlap. A match that crosses a block boundary by up to 31 bytes is still
            ' seen whole, and the HashSet drops positions found twice in the overlap.
            Dim readSize As Long = _bufferSize + 31
            Dim remaining As Long = _end - _position
            ' Clipped to the end of the region, so no byte past offset plus length is read or
            ' searched.
            Dim size As Integer = CInt(Math.Min(readSize, remaining))
            Dim buffer(size - 1) As Byte
            Dim read As Integer = _stream.Read(buffer, 0, size)
            If read = 0 Then Return False
            Me.Search(_needle, buffer, _position, read)
            ' A short read advances only by the bytes read, so the rest is read again on the next
            ' call. A complete final block shorter than BufferSize moves the position past the
            ' end, which ends the search; for example, 100 bytes left with a 65536 buffer.
            If read < size Then
                _position += read
            Else
                _position += _bufferSize
            End If
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Searches the specified data for the pattern of the specified regular expression.
    ''' </summary>
    ''' <param name="expression">The regular expression to search for.</param>
    ''' <param name="data">The search data.</param>
    ''' <param name="position">The stream position which corresponds with the start of the search data.</param>
    ''' <param name="length">The length of the search data.</param>
    Private Sub Search(expression As Regex, data As Byte(), position As Long, length As Integer)
        Dim s As String = _enc.GetString(data, 0, length)
        Dim matches As MatchCollection = expression.Matches(s)
        For Each match As Match In matches
            ' Stored as absolute stream positions: the block start plus the match index.
            _hits.Add(position + match.Index)
        Next
    End Sub
End Class
