''' <summary>
''' NTFS records read from bytes laid out as NTFS stores them, and buffer windows.
''' </summary>
Public Class DiscUtilsTests
    ''' <summary>
    ''' Writes the low `size` bytes of value least significant first, so value &amp;H507 with size 2
    ''' gives 07 then 05; bits above 8 × size are dropped.
    ''' </summary>
    Private Shared Sub Put(b() As Byte, offset As Integer, value As ULong, size As Integer)
        For i = 0 To size - 1
            b(offset + i) = CByte((value >> (8 * i)) And &HFFUL)
        Next
    End Sub

    ''' <summary>A resident attribute record: 24-byte header, then the value, padded to 8.</summary>
    Private Shared Function Resident(type As UInteger, value() As Byte) As Byte()
        ' The record length is the 24-byte header plus the value, rounded up to a multiple of 8: a
        ' 16-byte value gives (24 + 16 + 7) \ 8 × 8 = 40 bytes, and a 500-byte value gives 528.
        Dim r(((&H18 + value.Length + 7) \ 8) * 8 - 1) As Byte
        ' This writes the type at 0, the record length at 4 and the name offset at 0x0A. The
        ' non-resident flag at 8 and the name length at 9 stay zero, so the attribute is resident
        ' and unnamed.
        Put(r, 0, type, 4) : Put(r, 4, CULng(r.Length), 4) : Put(r, &HA, &H18, 2)
        ' The value length goes at 0x10 and the value offset at 0x14; the value starts right after
        ' the header, so both offsets are 0x18.
        Put(r, &H10, CULng(value.Length), 4) : Put(r, &H14, &H18, 2)
        Array.Copy(value, 0, r, &H18, value.Length)
        Return r
    End Function

    ''' <summary>
    ''' Builds a resident $FILE_NAME (0x30) value: the parent reference at 0, the name length in
    ''' characters at 0x40, the namespace byte at 0x41 and the UTF-16 name from 0x42. Times and
    ''' sizes stay zero.
    ''' </summary>
    Private Shared Function FileName(name As String, kind As Byte) As Byte()
        ' "longfilename.txt" gives 0x42 + 16 × 2 = 98 bytes.
        Dim v(&H42 + name.Length * 2 - 1) As Byte
        Put(v, 0, &H1000000000005UL, 8)
        v(&H40) = CByte(name.Length) : v(&H41) = kind
        Encoding.Unicode.GetBytes(name, 0, name.Length, v, &H42)
        Return Resident(&H30, v)
    End Function

    <Fact>
    Public Sub AttributeListAttribute_ReadsEntriesFromBytes()
        ' The list holds two 32-byte entries. Each has the type at 0, the entry length at 4, the
        ' name length at 6, the name offset at 7, the start VCN at 8, the base reference at 0x10,
        ' the attribute ID at 0x18 and the name from 0x1A.
        Dim list(63) As Byte
        Put(list, 0, &H10, 4) : Put(list, 4, 32, 2) : list(7) = &H1A : Put(list, &H10, &H1000000000005UL, 8)
        ' The second entry starts at 32, so its fields sit at 32 plus the offsets above; its
        ' 3-character name begins at 32 + 0x1A = 58.
        Put(list, 32, &H80, 4) : Put(list, 36, 32, 2) : list(38) = 3 : list(39) = &H1A
        Put(list, 40, 16, 8) : Put(list, 48, &H2000000000009UL, 8) : Put(list, 56, 3, 2)
        ' "ads" in UTF-16 fills bytes 58–63, ending exactly at the 64-byte list.
        Encoding.Unicode.GetBytes("ads", 0, 3, list, 58)
        ' Eight leading bytes make record.ReadFrom start at a nonzero offset.
        Dim bytes() As Byte = New Byte(7) {}.Concat(Resident(&H20, list)).ToArray()
        Dim records As New AttributeList()
        ' Here the list alone is read at offset 16 and reports the 64 bytes it consumed.
        Assert.Equal(64, records.ReadFrom(New Byte(15) {}.Concat(list).ToArray(), 16))
        Assert.Equal({"StandardInformation", "Data"}, records.Select(Function(r) r.Type.ToString()))

        Dim record As New AttributeRecord()
        ' The consumed count is the resident record length: 24 + 64 = 88, already a multiple of 8.
        Assert.Equal(bytes.Length - 8, record.ReadFrom(bytes, 8))
        Dim entries = New AttributeListAttribute(record).Entries.ToList()

        Assert.Equal(2, entries.Count)
        Assert.Equal(AttributeType.StandardInformation, entries(0).AttributeType)
        Assert.Equal(&H1000000000005UL, entries(0).BaseFileReference)
        Assert.Equal(AttributeType.Data, entries(1).AttributeType)
        Assert.Equal("ads", entries(1).Name)
        Assert.Equal(16UL, entries(1).StartVcn)
        Assert.Equal(&H2000000000009UL, entries(1).BaseFileReference)
        Assert.Equal(3US, entries(1).AttributeId)
    End Sub

    ''' <summary>
    ''' A 1024-byte FILE record with its update sequence applied, as on disk.
    ''' </summary>
    Private Shared Function MftRecord(created As Date, id As Guid, data() As Byte) As Byte()
        ' Only the creation FILETIME at offset 0 is set; the other 40 bytes stay zero.
        Dim si(47) As Byte
        Put(si, 0, CULng(Utils.DateConverter.ToFiletime(created)), 8)
        ' Attributes go in ascending type order: 0x10, two 0x30, 0x40, 0x80. With the 500-byte
        ' data they take 72 + 120 + 128 + 40 + 528 bytes. The $DATA value therefore runs from 440
        ' to 939, across bytes 510–511.
        Dim attrs = Resident(&H10, si).Concat(FileName("LONGFI~1.TXT", 2)).Concat(FileName("longfilename.txt", 1)) _
            .Concat(Resident(&H40, id.ToByteArray())).Concat(Resident(&H80, data)).ToList()
        ' The end marker is type 0xFFFFFFFF followed by four zero bytes.
        attrs.AddRange({&HFF, &HFF, &HFF, &HFF, 0, 0, 0, 0})
        Dim r(1023) As Byte
        Encoding.ASCII.GetBytes("FILE", 0, 4, r, 0)
        ' The update sequence array sits at 0x30 with 3 entries (the number plus one per 512-byte
        ' sector) and ends at 0x36, before the first attribute at 0x38. The in-use size at 0x18 is
        ' 0x38 + 896 = 952 for the 500-byte data, within 1024.
        Put(r, 4, &H30, 2) : Put(r, 6, 3, 2) : Put(r, &H14, &H38, 2) : Put(r, &H18, CULng(&H38 + attrs.Count), 4) : Put(r, &H1C, 1024, 4)
        attrs.CopyTo(r, &H38)
        Put(r, &H30, &H507, 2)
        ' For sectors 1 and 2, the last two bytes (510–511 and 1022–1023) are saved into array
        ' slots 0x32 and 0x34. They are then overwritten with the sequence number, which a reader
        ' must check and swap back.
        For i = 1 To 2
            r(&H30 + 2 * i) = r(512 * i - 2) : r(&H31 + 2 * i) = r(512 * i - 1)
            Put(r, 512 * i - 2, &H507, 2)
        Next
        Return r
    End Function

    <Fact>
    Public Sub MftEntryInfoAdapter_ReadsAttributesOfAnMftRecord()
        ' Varying bytes make any fixup left undone at 510–511 show up in the content comparison.
        Dim data = Enumerable.Range(0, 500).Select(Function(i) CByte(i Mod 251)).ToArray()
        Dim created As New Date(2020, 1, 2, 3, 4, 5)
        Dim id = Guid.NewGuid()

        Dim adapter As New MftEntryInfoAdapter(New MasterFileTableEntry(MftRecord(created, id, data), 0))

        ' Both names are kept, yet FileNameAttribute is expected to give the kind-1 long name, not
        ' the kind-2 short one.
        Assert.Equal(2, adapter.FileNameAttributes.Count)
        Assert.Equal("longfilename.txt", adapter.FileNameAttribute.FileName)
        Assert.Equal(&H1000000000005UL, adapter.FileNameAttribute.ParentDirectory)
        Assert.Equal(created, adapter.StandardInformationAttribute.CreationTime)
        Assert.Equal(id, adapter.ObjectIdAttribute.ObjectId)
        ' The $DATA value spans the end of the first 512-byte stride, where the fixup restores it.
        Dim dataAttr = adapter.Entry.Attributes.Single(Function(a) a.AttributeType = AttributeType.Data)
        Assert.Equal(data, Utils.DiscUtils.Utilities.ReadAll(dataAttr.Content))
    End Sub

    <Fact>
    Public Sub MasterFileTableEntry_RejectsBadRecords()
        ' Byte 1022 is the low byte of the sequence number at the end of sector 2. Zeroing it
        ' makes that sector disagree with offset 0x30, so the entry is refused.
        Dim torn = MftRecord(Date.Now, Guid.Empty, New Byte(9) {})
        torn(1022) = 0
        Assert.Throws(Of InvalidDataException)(Function() New MasterFileTableEntry(torn, 0))
        Dim unsigned = MftRecord(Date.Now, Guid.Empty, New Byte(9) {})
        ' Replacing the "F" of the "FILE" signature must also be refused.
        unsigned(0) = AscW("B"c)
        Assert.Throws(Of InvalidDataException)(Function() New MasterFileTableEntry(unsigned, 0))
    End Sub

    <Fact>
    Public Sub SubBuffer_ReadsAWindowOfALargerBuffer()
        Dim data = Enumerable.Range(0, 1000).Select(Function(i) CByte(i Mod 256)).ToArray()
        ' The window covers parent bytes 100–149; Ownership.None leaves the MemoryStream to the
        ' caller.
        Dim window As New Utils.DiscUtils.SubBuffer(New DiscUtils.Streams.StreamBuffer(New MemoryStream(data), DiscUtils.Streams.Ownership.None), 100, 50)

        Dim buf(19) As Byte
        ' The read asks for 20 bytes at 45 but gets only the 5 left before the window's end,
        ' parent bytes 145–149.
        Assert.Equal(5, window.Read(45, buf, 0, 20))
        Assert.Equal(data.Skip(145).Take(5), buf.Take(5))
        Assert.Equal(data.Skip(100).Take(50), Utils.DiscUtils.Utilities.ReadAll(window))
        ' The range 40–60 is clipped at the window length 50, giving one extent of start 40 and
        ' length 10.
        Dim extent = window.GetExtentsInRange(40, 20).Single()
        Assert.Equal(40L, extent.Start)
        Assert.Equal(10L, extent.Length)
    End Sub

    <Fact>
    Public Sub Utilities_ConvertLittleEndianAndPowersOfTwo()
        Assert.Equal(-1, Utils.DiscUtils.Utilities.ToInt32LittleEndian({&HFF, &HFF, &HFF, &HFF}, 0))
        ' Reading from index 1 skips the leading zero; the eight bytes are taken least significant
        ' first.
        Assert.Equal(&H1122334455667788L, Utils.DiscUtils.Utilities.ToInt64LittleEndian({0, &H88, &H77, &H66, &H55, &H44, &H33, &H22, &H11}, 1))
        Assert.Equal(3, Utils.DiscUtils.Utilities.Log2(8))
        ' 12 is not a power of two, so Log2 throws instead of rounding.
        Assert.Throws(Of ArgumentException)(Function() Utils.DiscUtils.Utilities.Log2(12))
        Assert.Equal(1024L, Utils.DiscUtils.Utilities.RoundUp(1000L, 512L))
    End Sub
End Class
