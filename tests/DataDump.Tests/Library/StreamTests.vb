''' <summary>
''' Sub-streams, stream and byte searches, LZ4 blocks and big-endian readers of the library.
''' </summary>
Public Class StreamTests
    ''' <summary>
    ''' Each byte equals its index modulo 256, so contents reveal their offset.
    ''' </summary>
    Private Shared Function Bytes(count As Integer) As Byte()
        Return Enumerable.Range(0, count).Select(Function(i) CByte(i Mod 256)).ToArray()
    End Function

    <Fact>
    Public Sub SubStream_ReadsAWindowOfALargerStream()
        Dim parent As New MemoryStream(Bytes(100))
        ' The window covers parent bytes 10–29.
        Dim window As Stream = parent.ToSubStream(10, 20)

        Dim buf(49) As Byte
        ' A 50-byte request is clipped to the window's 20 bytes; the next read at its end returns
        ' 0.
        Assert.Equal(20, window.Read(buf, 0, 50))
        Assert.Equal(Bytes(30).Skip(10), buf.Take(20))
        Assert.Equal(0, window.Read(buf, 0, 50))
        ' Five before the end of a 20-byte window is position 15, parent offset 25, so the first
        ' byte read is 25.
        Assert.Equal(15L, window.Seek(-5, SeekOrigin.End))
        Assert.Equal(5, window.Read(buf, 0, 10))
        Assert.Equal(25, buf(0))
    End Sub

    <Fact>
    Public Sub Windows_RejectAccessOutsideTheirBounds()
        Dim window As New Utils.SubStream(New MemoryStream(Bytes(100)), 10, 20)
        Assert.Throws(Of NotSupportedException)(Sub() window.Write(New Byte(0) {}, 0, 1))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() window.Seek(-1, SeekOrigin.Begin))
        ' A length of 91 from offset 10 would pass the parent's 100 bytes.
        Assert.Throws(Of ArgumentException)(Sub() window.SetLength(91))
        ' 90 + 11 = 101 exceeds the 100-byte parent.
        Assert.Throws(Of ArgumentException)(Function() New Utils.SubStream(New MemoryStream(Bytes(100)), 90, 11))

        Dim parent As New DiscUtils.Streams.StreamBuffer(New MemoryStream(Bytes(1000)), DiscUtils.Streams.Ownership.None)
        Dim buffer As New Utils.DiscUtils.SubBuffer(parent, 100, 50)
        ' Writing 10 bytes at 45 runs past the window length of 50.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() buffer.Write(45, New Byte(9) {}, 0, 10))
        ' 200 + 801 = 1001 exceeds the 1000-byte parent.
        Assert.Throws(Of ArgumentException)(Function() New Utils.DiscUtils.SubBuffer(parent, 200, 801))
    End Sub

    <Fact>
    Public Sub StreamSearcher_FindsPatternAcrossChunkBoundary()
        Dim data(2999) As Byte
        ' The search covers 100 to 2000. NEEDLE spans 1120–1125, across 1124, where the first
        ' 1024-byte step from 100 ends.
        Encoding.ASCII.GetBytes("NEEDLE", 0, 6, data, 1120)
        ' Past the end of the range, within a whole buffer of its last step.
        Encoding.ASCII.GetBytes("HAY", 0, 3, data, 2100)
        ' The needle crosses the first step of 1024 bytes and is found through the overlap.
        Dim searcher As New Utils.StreamSearcher(New MemoryStream(data), 100, 1900) With {.BufferLength = 1024}

        ' The offset is absolute in the stream, not relative to the range start.
        Assert.Equal(1120L, searcher.FindPattern("NEEDLE"))
        Assert.Equal(-1L, searcher.FindPattern("HAY"))
    End Sub

    <Fact>
    Public Sub AdvancedStreamSearcher_CollectsHitsOfEveryBlock()
        ' The match at 99–100 straddles the first and second 100-byte blocks; the other two lie
        ' inside a block.
        Dim data(299) As Byte
        For Each offset In {10, 99, 250}
            data(offset) = AscW("A"c) : data(offset + 1) = AscW("B"c)
        Next
        Dim searcher As New Utils.AdvancedStreamSearcher(New Text.RegularExpressions.Regex("AB"), New MemoryStream(data), 0, 300) With {.BufferSize = 100}

        Dim blocks As Integer = 0
        While searcher.Find()
            blocks += 1
        End While

        Assert.Equal(3, blocks)
        ' Hits are sorted before comparing, so their collection order does not matter.
        Assert.Equal({10L, 99L, 250L}, searcher.Hits.OrderBy(Function(h) h))
    End Sub

    <Fact>
    Public Sub ByteSearches_FindFirstAndAllOffsets()
        Dim searcher As New Utils.BufferedStreamSearcher(New MemoryStream(New Byte() {1, 2, 3, 2, 3}))
        Assert.Equal(1, searcher.IndexOfSequence({2, 3}))
        Assert.Equal(-1, searcher.IndexOfSequence({3, 1}))
        ' IndexOfAll also reports overlapping matches, here at 0 and 1.
        Assert.Equal({0, 1}, New Byte() {&HAA, &HAA, &HAA}.IndexOfAll({&HAA, &HAA}, 0))
    End Sub

    <Fact>
    Public Sub Lz4_DecompressesBlockWithShortOffsetMatch()
        ' "abc", then a match 3 bytes back of 17 bytes, then the last 12 bytes as literals.
        Dim src = New Byte() {&H3D, 97, 98, 99, 3, 0, &HC0}.Concat(Encoding.ASCII.GetBytes("0123456789AB")).ToArray()
        Dim expected = Encoding.ASCII.GetBytes("abcabcabcabcabcabcab0123456789AB")

        Dim dst32(31) As Byte, dst64(31) As Byte
        ' The result is the number of source bytes consumed: 7 + 12 = 19.
        Assert.Equal(src.Length, LZ4.LZ4_uncompress_safe32(src, dst32, 0, 0, 32))
        Assert.Equal(src.Length, LZ4.LZ4_uncompress_safe64(src, dst64, 0, 0, 32))
        Assert.Equal(expected, dst32)
        Assert.Equal(expected, dst64)
    End Sub

    <Fact>
    Public Sub Lz4_RejectsMatchBeforeOutputStart()
        Dim src(31) As Byte
        ' Token &H10 gives one literal "a", then a match at offset 5 when only 1 byte has been
        ' written, reaching before the output start.
        src(0) = &H10 : src(1) = 97 : src(2) = 5
        Assert.True(LZ4.LZ4_uncompress_safe32(src, New Byte(31) {}, 0, 0, 32) < 0)
        Assert.True(LZ4.LZ4_uncompress_safe64(src, New Byte(31) {}, 0, 0, 32) < 0)
    End Sub

    <Fact>
    Public Sub BinaryReader_ReadsBigEndianNumbers()
        ' The first 8 bytes are the IEEE double π and the next 4 the single 1.5, both big-endian.
        ' The nine 0xFF bytes are expected to decode as the varint −1.
        Dim data = New Byte() {&H40, &H9, &H21, &HFB, &H54, &H44, &H2D, &H18, &H3F, &HC0, 0, 0}.Concat(Enumerable.Repeat(CByte(&HFF), 9)).ToArray()
        Using reader As New BinaryReader(New MemoryStream(data))
            Assert.Equal(Math.PI, reader.ReadDoubleBE())
            Assert.Equal(1.5F, reader.ReadSingleBE())
            Assert.Equal(-1L, reader.ReadVarIntBE())
        End Using
    End Sub

    <Fact>
    Public Sub BinaryReader_RejectsOverlongVarint()
        Using reader As New BinaryReader(New MemoryStream(Enumerable.Repeat(CByte(&HFF), 12).ToArray()))
            ' Twelve bytes with the continuation bit set run past the 64-bit limit and must throw.
            Assert.Throws(Of Utils.SecureIoException)(Function() reader.ReadRawVarint64())
        End Using
    End Sub

    <Fact>
    Public Sub BinaryReader_ReadsTerminatedStringsAndSignedBigIntegers()
        ' U+0100 has a zero low byte in UTF-16.
        Dim text = "A" & ChrW(&H100) & "B"
        Dim unicode = Encoding.Unicode.GetBytes(text & vbNullChar)
        Dim data = unicode.Concat(unicode).Concat(Encoding.ASCII.GetBytes("abcd")).
            Concat(Encoding.Unicode.GetBytes(ChrW(&H100) & vbNullChar)).Concat(New Byte() {&H11, &HFF, 0}).ToArray()
        Using reader As New BinaryReader(New MemoryStream(data))
            Assert.Equal(text, reader.ReadNullTerminatedString(Encoding.Unicode))
            ' The read stops at the two-byte NUL, not at the zero low byte of U+0100.
            Assert.Equal(text, reader.ReadNullTerminatedAnsiString(Encoding.Unicode))
            ' A field filled to its end has no terminator; a UTF-16 terminator is left out whole.
            Assert.Equal("abcd", reader.ReadAsciiString(Encoding.ASCII, 4))
            ' Four UTF-16 bytes give U+0100 and its NUL, and the NUL is dropped.
            Assert.Equal(CStr(ChrW(&H100)), reader.ReadAsciiString(Encoding.Unicode, 4))
            ' Header &H11 is negative with one chunk, here of one byte, the magnitude 255; a
            ' header of no chunks gives zero.
            Assert.Equal("-255", reader.ReadBigInteger(1).ToString())
            Assert.Equal("0", reader.ReadBigInteger().ToString())
        End Using
    End Sub
End Class
