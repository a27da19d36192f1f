Imports System.Text.RegularExpressions
''' <summary>
''' Provides a way to search binary streams using regular expressions.
''' </summary>
Public Class StreamSearcher
#Region " Variables "
    ''' <summary>
    ''' The buffer length to use.
    ''' </summary>
    Private _bufferLength As Integer = 262144

    ''' <summary>
    ''' The number od bytes to overlap.
    ''' </summary>
    Private _overlap As Integer = 512

    ''' <summary>
    ''' The stream to search.
    ''' </summary>
    Private ReadOnly _stream As IO.Stream

    ''' <summary>
    ''' The starting offset of the search.
    ''' </summary>
    Private ReadOnly _searchOffset As Long

    ''' <summary>
    ''' The length of the search.
    ''' </summary>
    Private ReadOnly _searchLength As Long

    ''' <summary>
    ''' The encoding.
    ''' </summary>
    Private ReadOnly _e As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

#End Region

#Region " Platform Invocations "

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:DD.Utilities.StreamSearcher" /> class.
    ''' </summary>
    ''' <param name="stream"> The stream to search within. </param>
    ''' <param name="offset"> The 0-based offset to start the search at. </param>
    ''' <param name="length"> The number of bytes to search in. </param>
    Public Sub New(stream As IO.Stream, offset As Long, length As Long)
        ' The range must lie inside a non-empty stream: offset below Length, and offset plus
        ' length at most Length; a zero length is accepted.
        If stream Is Nothing Then Throw New ArgumentNullException("stream")
        If stream.Length = 0L Then Throw New ArgumentException("The specified stream is empty.",
                                                               "stream")
        If offset < 0L OrElse offset >= stream.Length Then Throw New ArgumentOutOfRangeException("offset",
                                                                                                "The specified offset is outside of the stream's range.")
        If length < 0L OrElse offset + length > stream.Length Then Throw New ArgumentOutOfRangeException("length",
                                                                                                        "The specified length exceeds the end of the stream.")

        Me._stream = stream
        Me._searchOffset = offset
        Me._searchLength = length
    End Sub

    ''' <summary>
    ''' Gets or sets the length of the buffer used for searching the stream at a time.
    ''' </summary>
    ''' <value> The length of the buffer used for searching the stream at a time. </value>
    Public Property BufferLength As Integer
        Get
            Return Me._bufferLength
        End Get
        Set
            ' BufferLength is the step of the search loop, so it must be positive.
            Me._bufferLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of bytes to overlap when moving the search window to the next segment
    ''' in the stream.
    ''' </summary>
    ''' <value>
    ''' The number of bytes to overlap when moving the search window to the next segment in the
    ''' stream.
    ''' </value>
    Public Property Overlap As Integer
        Get
            Return Me._overlap
        End Get
        Set
            ' Each read takes BufferLength plus Overlap bytes but advances by BufferLength, so a
            ' match crossing a chunk boundary is found only if it ends within Overlap bytes past
            ' that boundary.
            Me._overlap = Value
        End Set
    End Property

    ''' <summary>
    ''' Finds the first instance of the specified pattern within the stream.
    ''' </summary>
    ''' <param name="pattern"> The regular expression pattern to match. </param>
    ''' <returns> The 0-based position if found; otherwise, -1. </returns>
    ''' <exception cref="ArgumentException">
    ''' The pattern passed to the method is null or an
    '''     empty regular expression has been used where it is not allowed.
    ''' </exception>
    ''' <exception cref="RegexParseException">
    ''' The pattern is not valid
    '''     regular expression.
    ''' </exception>
    Public Function FindPattern(pattern As String) As Long
        Return Me.FindFirstInstanceInternal(New Regex(pattern))
    End Function

    ''' <summary>
    ''' Finds the first instance of the specified pattern within the stream.
    ''' </summary>
    ''' <param name="pattern"> The regular expression pattern to match. </param>
    ''' <param name="options">
    ''' A bitwise combination of the enumeration values that provide
    '''     options for matching.
    ''' </param>
    ''' <returns> The 0-based position if found; otherwise, -1. </returns>
    ''' <exception cref="ArgumentException">
    ''' The pattern passed to the method is null or an
    '''     empty regular expression has been used where it is not allowed.
    ''' </exception>
    ''' <exception cref="RegexParseException">
    ''' The pattern is not valid
    '''     regular expression.
    ''' </exception>
    Public Function FindPattern(pattern As String,
                                options As System.Text.RegularExpressions.RegexOptions) As Long
        Return Me.FindFirstInstanceInternal(New Regex(pattern,
                                                      options))
    End Function

    ''' <summary>
    ''' Finds the first instance of the specified pattern within the stream.
    ''' </summary>
    ''' <param name="rx"> The regular expression to match. </param>
    ''' <returns> The 0-based position if found; otherwise, -1. </returns>
    ''' <exception cref="ArgumentException">
    ''' The pattern passed to the method is null or an
    '''     empty regular expression has been used where it is not allowed.
    ''' </exception>
    ''' <exception cref="RegexParseException">
    ''' The pattern is not valid
    '''     regular expression.
    ''' </exception>
    Public Function FindPattern(rx As Regex) As Long
        Return Me.FindFirstInstanceInternal(rx)
    End Function
#End Region

    ''' <summary>
    ''' Finds the first instance of the specified pattern within the stream.
    ''' </summary>
    ''' <param name="rx"> The regular expression to match. </param>
    ''' <returns> The 0-based position if found; otherwise, -1. </returns>
    ''' <exception cref="ArgumentException">
    ''' The pattern passed to the method is null or an
    '''     empty regular expression has been used where it is not allowed.
    ''' </exception>
    ''' <exception cref="RegexParseException">
    ''' The pattern is not valid
    '''     regular expression.
    ''' </exception>
    Private Function FindFirstInstanceInternal(rx As Regex) As Long
        ' With the defaults the buffer is 262656 bytes, and a 1000-byte range shrinks it to 1000.
        ' A zero-length range gives an empty buffer, so the first Read returns 0 and the result is
        ' -1.
        Dim buffer As Byte() = New Byte(CInt(Math.Min(CLng(Me._bufferLength + Me._overlap),
                                                       Me._searchLength)) - 1) {}
        Dim searchEnd As Long = Me._searchOffset + Me._searchLength

        Dim result As Long = -1L

        ' Chunks are searched from the lowest offset upward, and the loop stops at the first chunk
        ' that holds a match.
        For i As Long = Me._searchOffset To searchEnd Step Me._bufferLength
            ' The stream must support seeking, and its position is left where the last read ended.
            Me._stream.Seek(i, IO.SeekOrigin.Begin)

            ' Read may return fewer bytes than requested. Only bytesRead bytes are decoded, so
            ' leftover bytes from the previous chunk are never matched.
            Dim bytesRead As Integer = Me._stream.Read(buffer,
                                                   0,
                                                   CInt(Math.Min(buffer.Length, searchEnd - i)))
            If bytesRead = 0 Then
                Exit For
            End If

            result = CheckRegexMatch(rx,
                                     buffer,
                                     i,
                                     bytesRead)

            If result <> -1L Then
                Exit For
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Checks the regex match.
    ''' </summary>
    ''' <param name="rx"> The regex. </param>
    ''' <param name="buffer"> The buffer. </param>
    ''' <param name="searchOffset"> The search offset. </param>
    ''' <param name="bytesRead"> The bytes read. </param>
    ''' <returns>
    ''' The 0-based position of the match if found; otherwise, -1.
    ''' </returns>
    Private Function CheckRegexMatch(rx As Regex,
                                     buffer As Byte(),
                                     searchOffset As Long,
                                     bytesRead As Integer) As Long
        ' Code page 28591 maps every byte to exactly one character, so a character index in the
        ' string equals the byte offset in the buffer.
        Dim str As String = Me._e.GetString(buffer,
                                            0,
                                            bytesRead)
        Dim match As Match = rx.Match(str)
        If match.Success Then
            ' The result is an absolute stream position, not one relative to the search offset: a
            ' match at index 10 of the chunk read at 1000 returns 1010.
            Return searchOffset + match.Index
        Else
            Return -1L
        End If
    End Function

End Class
