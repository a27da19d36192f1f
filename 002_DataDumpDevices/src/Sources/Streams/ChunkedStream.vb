Imports System.IO
Imports System.IO.Compression

Namespace Global.DD.Sources.Streams

    ''' <summary>
    ''' Base of the EnCase image streams: the media is cut in chunks of ChunkSize bytes, each stored
    ''' in one of the segment files, zlib-compressed or plain. The last chunk read is kept.
    ''' </summary>
    Friend MustInherit Class ChunkedStream
        Inherits ImageStream

        ''' <summary>Where a chunk is stored.</summary>
        Protected Structure Chunk
            ''' <summary>Index of its file in Segments.</summary>
            Public Segment As Integer
            ''' <summary>Its start in the segment file, or the 8-byte fill pattern when Fill is set.</summary>
            Public Offset As Long
            Public Size As Long
            Public Compressed As Boolean
            ''' <summary>The chunk is not stored: Offset repeated fills it.</summary>
            Public Fill As Boolean
        End Structure

        Protected ReadOnly Segments As New List(Of BinaryReader)
        Protected ReadOnly Chunks As New List(Of Chunk)
        Protected ChunkSize As Integer

        Private _cachedIndex As Integer = -1
        Private _cachedData As Byte()

        Protected Function OpenSegment(path As String) As BinaryReader
            Dim reader As New BinaryReader(New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
            Segments.Add(reader)
            Return reader
        End Function

        Protected Overrides Function ReadAt(position As Long, buffer As Byte(), offset As Integer, count As Integer) As Integer
            Dim index As Integer = CInt(position \ ChunkSize)
            If index >= Chunks.Count Then Return 0

            If index <> _cachedIndex Then
                _cachedData = ReadChunk(Chunks(index))
                _cachedIndex = index
            End If

            Dim start As Integer = CInt(position Mod ChunkSize)
            Dim length As Integer = Math.Min(count, _cachedData.Length - start)
            If length <= 0 Then Return 0
            System.Buffer.BlockCopy(_cachedData, start, buffer, offset, length)
            Return length
        End Function

        Private Function ReadChunk(chunk As Chunk) As Byte()
            Dim data As Byte()
            If chunk.Fill Then
                Dim pattern As Byte() = BitConverter.GetBytes(chunk.Offset)
                data = New Byte(ChunkSize - 1) {}
                For i As Integer = 0 To data.Length - 1
                    data(i) = pattern(i Mod 8)
                Next
                Return data
            End If

            Dim reader As BinaryReader = Segments(chunk.Segment)
            reader.BaseStream.Position = chunk.Offset
            data = reader.ReadBytes(CInt(chunk.Size))
            If chunk.Compressed Then Return Inflate(data)

            ' A plain chunk is followed by its Adler-32 checksum, which is left out.
            If data.Length > ChunkSize Then Array.Resize(data, ChunkSize)
            Return data
        End Function

        ''' <summary>
        ''' Decompresses zlib data: a 2-byte header, deflate data and an Adler-32 checksum that is
        ''' not read.
        ''' </summary>
        Protected Shared Function Inflate(data As Byte()) As Byte()
            Using input As New MemoryStream(data, 2, data.Length - 2),
                  inflater As New DeflateStream(input, CompressionMode.Decompress),
                  output As New MemoryStream()
                inflater.CopyTo(output)
                Return output.ToArray()
            End Using
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                For Each reader As BinaryReader In Segments
                    reader.Dispose()
                Next
                Segments.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
