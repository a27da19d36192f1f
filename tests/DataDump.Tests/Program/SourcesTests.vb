Imports System.IO.Compression
Imports DataDump.Devices
Imports DD.Sources
Imports DD.Sources.Streams
Imports DD.Sources.Streams.Zip

''' <summary>
''' Image sources: each kind is built from known bytes, opened through SourceLoader as the main
''' form opens it (an E01 through EvfStream), and must read back the same bytes.
''' </summary>
Public Class SourcesTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, named by a fresh GUID, so image
    ''' files from other tests or runs do not collide. Every helper writes into it, and Dispose
    ''' removes it.
    ''' </summary>
    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "dd-sources-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An IOException from the delete, such as one caused by a file still held open, is
        ' swallowed so that cleanup does not fail the test.
        Try
            Directory.Delete(_folder, True)
        Catch ex As IOException
        End Try
    End Sub

#Region "Helpers"
    ''' <summary>
    ''' Each byte is i * 7 mod 256, shifted by one more every 251 bytes, so the bytes do not repeat
    ''' every 256 and a read from a wrong offset shows as a mismatch. For example, byte 251 is (1757
    ''' + 1) mod 256 = 222.
    ''' </summary>
    Private Shared Function Pattern(count As Integer) As Byte()
        Return Enumerable.Range(0, count).Select(Function(i) CByte((i * 7 + i \ 251) Mod 256)).ToArray()
    End Function

    Private Function Write(name As String, data As Byte()) As String
        Dim file As String = Path.Combine(_folder, name)
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    ''' <summary>
    ''' Loads path as the main form does, on the window thread that takes the loader's reports, and
    ''' returns its last report and the count of reports after Loading, once its worker is done.
    ''' </summary>
    Private Shared Function Load(file As String) As (Loader As SourceLoader, Mode As SourceMode, Message As String, Reports As Integer)
        Dim mode As SourceMode = SourceMode.Loading
        Dim message As String = Nothing
        Dim reports As Integer = 0
        ' Reports in the Loading state are ignored, so mode changes only on the first report in
        ' another state, and only those reports are counted; that is why a plain load expects
        ' Reports = 1.
        Dim loader As New SourceLoader(Sub(state, text)
                                           If state = SourceMode.Loading Then Return
                                           mode = state
                                           message = text
                                           reports += 1
                                       End Sub)
        ' The loader's private BackgroundWorker is read by reflection so that the wait below also
        ' needs the worker to be idle, not only a final report.
        Dim worker = DirectCast(GetType(SourceLoader).GetField("_worker", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(loader), ComponentModel.BackgroundWorker)
        OnFormThread(Sub()
                         ' LoadSource runs on the window thread so that the worker's reports
                         ' arrive there while PumpUntil processes messages. The wait fails with
                         ' "timed out" after 10 seconds.
                         loader.LoadSource(file)
                         PumpUntil(Function() mode <> SourceMode.Loading AndAlso Not worker.IsBusy, 10000)
                     End Sub)
        Return (loader, mode, message, reports)
    End Function

    ''' <summary>Reads the whole stream with one call that asks for more than it holds.</summary>
    Private Shared Function ReadAll(stream As Stream) As Byte()
        ' The buffer is ten elements longer than the stream, because Length + 9 is the upper
        ' bound. One Read must therefore return exactly Length, which shows the stream stops at
        ' its end; for example, 5000 bytes are read into 5010.
        Dim data(CInt(stream.Length) + 9) As Byte
        stream.Position = 0
        Assert.Equal(CInt(stream.Length), stream.Read(data, 0, data.Length))
        Return data.Take(CInt(stream.Length)).ToArray()
    End Function

    Private Shared Function Zlib(data As Byte()) As Byte()
        Using output As New MemoryStream()
            ' &H78 &H9C is a zlib header. DeflateStream writes only raw deflate data and leaves
            ' output open (True) so that the Adler-32 trailer can follow.
            output.WriteByte(&H78) : output.WriteByte(&H9C)
            Using deflater As New DeflateStream(output, CompressionMode.Compress, True)
                deflater.Write(data, 0, data.Length)
            End Using
            ' This is Adler-32 over the uncompressed bytes: a is one plus the byte sum, and b is
            ' the sum of the running a values, both modulo 65521.
            Dim a As Integer = 1, b As Integer = 0
            For Each value As Byte In data
                a = (a + value) Mod 65521 : b = (b + a) Mod 65521
            Next
            ' The checksum is b in the high 16 bits and a in the low 16 bits. GetBytes gives
            ' little-endian bytes, which are reversed here to the big-endian order of the zlib
            ' trailer.
            output.Write(BitConverter.GetBytes((b << 16) Or a).Reverse().ToArray(), 0, 4)
            Return output.ToArray()
        End Using
    End Function

    ''' <summary>An EWF section: a 76-byte header (name, next offset, size), then its data.</summary>
    Private Shared Sub EvfSection(w As BinaryWriter, name As String, data As Byte(), Optional last As Boolean = False)
        ' start is the section's own offset, so the next field is start + 76 + data length. For
        ' example, the volume section at offset 13 with 1052 data bytes points to 1141, while a
        ' last section points to itself with size 0.
        Dim start As Long = w.BaseStream.Position
        w.Write(Encoding.ASCII.GetBytes(name.PadRight(16, ChrW(0))))
        w.Write(If(last, start, start + 76 + data.Length))
        w.Write(If(last, 0L, 76L + data.Length))
        ' The 16 name bytes, two 8-byte Longs and these 44 zero bytes make the 76-byte header that
        ' the offsets assume.
        w.Write(New Byte(43) {})
        w.Write(data)
    End Sub

    ''' <summary>
    ''' Writes disk.E01 and disk.E02 of 1024-byte chunks (2 sectors of 512), the first three chunks
    ''' in the first file. Every chunk is compressed but the second, stored plain with a checksum.
    ''' </summary>
    Private Function WriteE01(data As Byte()) As String
        ' The file is cut into 1024-byte chunks with a short last chunk: 4608 bytes give (4608 +
        ' 1023) \ 1024 = 5 chunks, four full ones and one of 512 bytes.
        Dim chunks = Enumerable.Range(0, (data.Length + 1023) \ 1024).Select(Function(i) data.Skip(i * 1024).Take(1024).ToArray()).ToList()
        For segment As Integer = 1 To 2
            Using w As New BinaryWriter(IO.File.Create(Path.Combine(_folder, "disk.E0" & segment)))
                ' Each segment starts with the 8-byte signature value that SourceIdentifier
                ' matches as EnCase, then a byte 1, the segment number and a zero UShort, which is
                ' 13 bytes before the first section.
                w.Write(71787170167674437L) : w.Write(CByte(1)) : w.Write(CUShort(segment)) : w.Write(CUShort(0))
                If segment = 1 Then
                    ' Only segment 1 has the 1052-byte volume data: the chunk count at 4, 2 at 8,
                    ' 512 at 12, and the sector count as a Long at 16, which is 4608 \ 512 = 9
                    ' here.
                    Dim volume(1051) As Byte
                    BitConverter.GetBytes(chunks.Count).CopyTo(volume, 4)
                    BitConverter.GetBytes(2).CopyTo(volume, 8)
                    BitConverter.GetBytes(512).CopyTo(volume, 12)
                    BitConverter.GetBytes(CLng(data.Length \ 512)).CopyTo(volume, 16)
                    EvfSection(w, "volume", volume)
                End If
                ' Segment 1 stores chunks 0 to 2, and segment 2 starts at chunk 3 and takes the
                ' rest, up to 99, so five chunks split three and two.
                Dim first As Integer = If(segment = 1, 0, 3)
                ' first + i is the chunk index across both segments. Only chunk 1 stays plain,
                ' with four zero bytes after its 1024 data bytes; every other chunk goes through
                ' Zlib.
                Dim stored = chunks.Skip(first).Take(If(segment = 1, 3, 99)).Select(Function(c, i) If(first + i = 1, c.Concat(New Byte(3) {}).ToArray(), Zlib(c))).ToList()
                ' The table starts with its entry count and 20 zero bytes, a 24-byte header,
                ' before the 4-byte entries.
                Dim table As New List(Of Byte)(BitConverter.GetBytes(stored.Count).Concat(New Byte(19) {}))
                ' Entry offsets are absolute in the segment file. Sector data begins 76 bytes
                ' after the header that starts at the current position, and each entry advances by
                ' the stored length, including chunk 1's four extra bytes.
                Dim offset As Long = w.BaseStream.Position + 76
                For i As Integer = 0 To stored.Count - 1
                    ' The top bit marks a compressed chunk, and chunk 1 leaves it clear. Offsets
                    ' in this test stay far below that bit.
                    table.AddRange(BitConverter.GetBytes(CUInt(offset) Or If(first + i = 1, 0UI, &H80000000UI)))
                    offset += stored(i).Length
                Next
                EvfSection(w, "sectors", stored.SelectMany(Function(c) c).ToArray())
                EvfSection(w, "table", table.Concat(New Byte(3) {}).ToArray())
                ' A closing section of size 0 that points to itself: "next" ends segment 1 and
                ' "done" ends segment 2.
                EvfSection(w, If(segment = 1, "next", "done"), {}, True)
            End Using
        Next
        Return Path.Combine(_folder, "disk.E01")
    End Function

    ''' <summary>An EWF2 section: its data, then a 64-byte descriptor pointing back to the previous one.</summary>
    Private Shared Function Ex01Section(w As BinaryWriter, tag As Integer, data As Byte(), previous As Long) As Long
        ' The data comes first and the 64-byte descriptor after it: the tag, a zero Int, the
        ' previous descriptor's offset, the data length as a Long, 64, a zero Int and 32 zero
        ' bytes (4+4+8+8+4+4+32). The returned offset becomes the next call's previous, which
        ' chains the descriptors backward.
        w.Write(data)
        Dim descriptor As Long = w.BaseStream.Position
        w.Write(tag) : w.Write(0) : w.Write(previous) : w.Write(CLng(data.Length)) : w.Write(64) : w.Write(0)
        w.Write(New Byte(31) {})
        Return descriptor
    End Function

    Private Shared Function Ex01Object(ParamArray lines As String()) As Byte()
        ' The text is a UTF-16 byte-order mark, then the lines joined by line feeds in UTF-16, all
        ' passed through Zlib. The empty last line makes the text end in a line feed.
        Return Zlib(Encoding.Unicode.GetPreamble().Concat(Encoding.Unicode.GetBytes(String.Join(vbLf, lines))).ToArray())
    End Function

    ''' <summary>Writes disk.Ex01: compressed chunks of 1024 bytes, the second stored plain.</summary>
    Private Function WriteEx01(data As Byte()) As String
        Dim file As String = Path.Combine(_folder, "disk.Ex01")
        Using w As New BinaryWriter(IO.File.Create(file))
            ' The header is the 8-byte signature value that SourceIdentifier matches as Expert,
            ' bytes 2 and 1, a UShort 1, an Int 1 and 16 zero bytes: 32 bytes in all.
            w.Write(36321323789997637L) : w.Write(CByte(2)) : w.Write(CByte(1)) : w.Write(CUShort(1)) : w.Write(1) : w.Write(New Byte(15) {})
            ' A previous of 0 ends the backward chain. This object gives data.Length \ 512, which
            ' is 9 for 4608 bytes, under ts and 512 under bp, separated by a tab.
            Dim previous As Long = Ex01Section(w, 1, Ex01Object("1", "main", "ts" & vbTab & "bp", (data.Length \ 512) & vbTab & "512", ""), 0)
            previous = Ex01Section(w, 2, Ex01Object("1", "main", "sb", "2", ""), previous)
            Dim table As New MemoryStream()
            Dim entries As New BinaryWriter(table)
            ' The table header is a zero Long, the chunk count written as a 4-byte Integer, and 20
            ' zero bytes; the entries follow in the same stream.
            entries.Write(0L) : entries.Write((data.Length + 1023) \ 1024) : entries.Write(New Byte(19) {})
            Dim chunks As New MemoryStream()
            For i As Integer = 0 To (data.Length - 1) \ 1024
                Dim chunk = data.Skip(i * 1024).Take(1024).ToArray()
                Dim stored = If(i = 1, chunk.Concat(New Byte(3) {}).ToArray(), Zlib(chunk))
                ' An entry holds the absolute offset as a Long, the stored length, and a flag that
                ' is 2 for plain chunk 1 and 1 otherwise. The offset is correct because nothing
                ' reaches w before the chunk section, whose data starts at w's current position.
                entries.Write(w.BaseStream.Position + chunks.Length) : entries.Write(stored.Length) : entries.Write(If(i = 1, 2, 1))
                chunks.Write(stored, 0, stored.Length)
            Next
            ' The chunks become section 3, and the table that points into them follows as section
            ' 4 with four zero bytes after it; an empty &HF section then closes the chain.
            previous = Ex01Section(w, 3, chunks.ToArray(), previous)
            previous = Ex01Section(w, 4, table.ToArray().Concat(New Byte(3) {}).ToArray(), previous)
            Ex01Section(w, &HF, {}, previous)
        End Using
        Return file
    End Function
#End Region

    <Fact>
    Public Sub RawImage_LoadsAndReadsBack()
        Dim data = Pattern(5000)
        ' A raw image reports Loaded once, and that is its only report besides Loading.
        Dim result = Load(Write("disk.dd", data))

        Assert.Equal(SourceMode.Loaded, result.Mode)
        Assert.Equal(1, result.Reports)
        Assert.Equal(SourceType.Raw, result.Loader.GetSourceType())
        Assert.Equal(5000L, result.Loader.GetLength())
        Assert.Equal(data, ReadAll(result.Loader.GetStream()))
        result.Loader.GetStream().Dispose()
    End Sub

    <Fact>
    Public Sub SplitRaw_ReadsItsNumberedFilesAsOneImage()
        Dim data = Pattern(5000)
        ' The numbered pieces hold 2000 + 1000 + 2000 bytes. disk.005 lies past the missing
        ' disk.004, so the image stays 5000 bytes and its three bytes are not read.
        Write("disk.001", data.Take(2000).ToArray())
        Write("disk.002", data.Skip(2000).Take(1000).ToArray())
        Write("disk.003", data.Skip(3000).ToArray())
        Write("disk.005", {1, 2, 3})
        Dim result = Load(Path.Combine(_folder, "disk.001"))

        Assert.Equal(SourceMode.Loaded, result.Mode)
        Assert.Equal(1, result.Reports)
        Assert.Equal(SourceType.SplitRaw, result.Loader.GetSourceType())
        Dim stream = result.Loader.GetStream()
        ' The set ends at the first missing number; a read crosses the files.
        Assert.Equal(data, ReadAll(stream))
        Dim part(9) As Byte
        ' From five bytes before the end, a request for ten returns only five.
        stream.Seek(-5, SeekOrigin.End)
        Assert.Equal(5, stream.Read(part, 0, 10))
        ' Bytes 2995 to 3004 span the end of disk.002, which ends at 3000, and the start of
        ' disk.003.
        stream.Position = 2995
        Assert.Equal(10, stream.Read(part, 0, 10))
        Assert.Equal(data.Skip(2995).Take(10), part)
        stream.Dispose()
    End Sub

    <Fact>
    Public Sub Ex01_LoadsAndReadsBackItsChunks()
        Dim data = Pattern(4608)
        Dim result = Load(WriteEx01(data))

        Assert.Equal(SourceMode.Loaded, result.Mode)
        Assert.Equal(SourceType.Expert, result.Loader.GetSourceType())
        Assert.Equal(4608L, result.Loader.GetLength())
        Assert.Equal(data, ReadAll(result.Loader.GetStream()))
        result.Loader.GetStream().Dispose()
    End Sub

    <Fact>
    Public Sub Zip_ReadsItsLargestFileAndSeeksBack()
        Dim data = Pattern(200000)
        Dim file As String = Path.Combine(_folder, "disk.zip")
        ' The archive holds an 8-byte notes.txt and the 200000-byte disk.dd, and the read-back
        ' shows that the larger entry is the one loaded.
        Using archive As New ZipArchive(IO.File.Create(file), ZipArchiveMode.Create)
            Using notes As New StreamWriter(archive.CreateEntry("notes.txt").Open())
                notes.Write("acquired")
            End Using
            Using image As Stream = archive.CreateEntry("disk.dd").Open()
                image.Write(data, 0, data.Length)
            End Using
        End Using
        Dim result = Load(file)

        Assert.Equal(SourceMode.Loaded, result.Mode)
        Assert.Equal(SourceType.Archive, result.Loader.GetSourceType())
        Dim stream = result.Loader.GetStream()
        Assert.Equal(data, ReadAll(stream))
        Dim part(99) As Byte
        stream.Position = 150000
        Assert.Equal(100, stream.Read(part, 0, 100))
        Assert.Equal(data.Skip(150000).Take(100), part)
        ' After the read at 150000, the position moves back to 70000, behind what was already
        ' read.
        stream.Position = 70000
        Assert.Equal(100, stream.Read(part, 0, 100))
        Assert.Equal(data.Skip(70000).Take(100), part)
        stream.Dispose()
    End Sub

    <Fact>
    Public Sub E01_ReadsBackThroughEvfStreamAcrossSegments()
        Dim data = Pattern(4608)
        Dim file As String = WriteE01(data)
        ' The type is checked through SourceIdentifier directly; the file is then read through
        ' EvfStream itself, not through Load.
        Assert.Equal(SourceType.EnCase, SourceIdentifier.GetSourceType(file))

        Using stream As New EvfStream(file)
            Assert.Equal(4608L, stream.Length)
            Assert.Equal(data, ReadAll(stream))
            Dim part(99) As Byte
            ' Bytes 3000 to 3099 straddle chunk 2 (2048 to 3071), the last chunk in disk.E01, and
            ' chunk 3 in disk.E02, so this read crosses the segment files.
            stream.Position = 3000
            Assert.Equal(100, stream.Read(part, 0, 100))
            Assert.Equal(data.Skip(3000).Take(100), part)
        End Using
    End Sub

    <Fact>
    Public Sub MissingOrEmptyFiles_FailWithTheirMessage()
        Dim missing = Load(Path.Combine(_folder, "none.dd"))
        Assert.Equal(SourceMode.Failed, missing.Mode)
        Assert.Contains("none.dd", missing.Message)
        Assert.Contains("not found", missing.Message)

        Dim empty = Load(Write("empty.001", {}))
        Assert.Equal(SourceMode.Failed, empty.Mode)
        Assert.Contains("zero-length", empty.Message)

        ' Text that does not form an Ex01 structure must fail; its message is not checked.
        Dim broken = Load(Write("broken.Ex01", Encoding.ASCII.GetBytes("EVF2 but not really")))
        Assert.Equal(SourceMode.Failed, broken.Mode)
    End Sub

    <Fact>
    Public Sub SourceIdentifier_PrefersTheSignatureToTheName()
        ' Each file holds only eight bytes: the EnCase or Expert signature value, or a PK 3 4 zip
        ' header, under an extension that points elsewhere. The signature wins in each case.
        Assert.Equal(SourceType.EnCase, SourceIdentifier.GetSourceType(Write("renamed.dd", BitConverter.GetBytes(71787170167674437L))))
        Assert.Equal(SourceType.Expert, SourceIdentifier.GetSourceType(Write("renamed.bin", BitConverter.GetBytes(36321323789997637L))))
        Assert.Equal(SourceType.Archive, SourceIdentifier.GetSourceType(Write("renamed.img", {&H50, &H4B, 3, 4, 0, 0, 0, 0})))
        ' With no signature the name decides: .img gives Image and .bin gives Unknown. A missing
        ' .E01 gives EnCase from its extension alone.
        Assert.Equal(SourceType.Image, SourceIdentifier.GetSourceType(Write("plain.img", Pattern(16))))
        Assert.Equal(SourceType.EnCase, SourceIdentifier.GetSourceType(Path.Combine(_folder, "missing.E01")))
        Assert.Equal(SourceType.Unknown, SourceIdentifier.GetSourceType(Write("plain.bin", Pattern(16))))
    End Sub

    <Fact>
    Public Sub SegmentExtensions_CountPast99InLetters()
        Assert.Equal(".E01", ExtensionHelper.GetFileExtension(1, ImageType.Evf))
        Assert.Equal(".E99", ExtensionHelper.GetFileExtension(99, ImageType.Evf))
        ' Past 99 the last two characters count in letters from AA: 100 is EAA, 126 = 100 + 26 is
        ' EBA, and 776 = 100 + 26 × 26 carries into the first letter, changing E to F.
        Assert.Equal(".EAA", ExtensionHelper.GetFileExtension(100, ImageType.Evf))
        Assert.Equal(".EBA", ExtensionHelper.GetFileExtension(126, ImageType.Evf))
        Assert.Equal(".FAA", ExtensionHelper.GetFileExtension(776, ImageType.Evf))
        Assert.Equal(".Ex02", ExtensionHelper.GetFileExtension(2, ImageType.Ex01))
        ' Ex01 keeps its two-character prefix up to 99; at 776 the same carry turns x into y,
        ' giving EyAA.
        Assert.Equal(".EyAA", ExtensionHelper.GetFileExtension(776, ImageType.Ex01))
    End Sub

    <Fact>
    Public Sub HashJob_ReportsReachTheFormsStates()
        Dim data = Pattern(70000)
        Dim target As String = Path.Combine(_folder, "copy.bin")
        Dim states As New List(Of JobState)
        ' The callback records each report's state. Begin runs on the window thread so that the
        ' reports arrive there while PumpUntil runs messages, for up to 10 seconds.
        Dim job As New FileHashJob(Sub(info) states.Add(info.State))
        OnFormThread(Sub()
                         job.Begin(New MemoryStream(data), 0, data.Length, target, HashAlgorithmKind.None)
                         PumpUntil(Function() states.Contains(JobState.Completed), 10000)
                     End Sub)

        Assert.Equal(JobState.Started, states.First())
        Assert.Contains(JobState.Progress, states)
        Assert.Equal(JobState.Completed, states.Last())
        Assert.Equal(data, IO.File.ReadAllBytes(target))
    End Sub
End Class
