Imports Newtonsoft.Json
Imports RENLAVO.Utilities.Shell
Imports RENLAVO.Utilities.Serialization.PropertyStore

''' <summary>
''' Item ID lists with their extension blocks, serialized property stores and the dictionary
''' serializer, read from bytes built here.
''' </summary>
Public Class ShellTests
    ''' <summary>
    ''' The root item carries this class ID, and ItemIDListReader.ClsId is expected to return it.
    ''' </summary>
    Private Shared ReadOnly MyComputer As New Guid("20D04FE0-3AEA-1069-A2D8-08002B30309D")

    ''' <summary>Little-endian bytes of each part; a String is UTF-16 with its terminator.</summary>
    Private Shared Function Bytes(ParamArray parts As Object()) As Byte()
        ' Strings get UTF-16 with a NUL and Guids their ToByteArray form. Any other value goes to
        ' the late-bound BinaryWriter.Write chosen by its runtime type. An unsuffixed literal such
        ' as 7 or &HBEEF0004 is an Integer and writes 4 bytes; a Long writes 8.
        Using ms As New MemoryStream(), w As New BinaryWriter(ms)
            For Each p In parts
                If TypeOf p Is String Then
                    w.Write(Encoding.Unicode.GetBytes(CStr(p) & vbNullChar))
                ElseIf TypeOf p Is Guid Then
                    w.Write(CType(p, Guid).ToByteArray())
                Else
                    w.Write(p)
                End If
            Next
            ' The stream is flushed and read inside the Using, before the writer is disposed.
            w.Flush()
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Ascii(text As String) As Byte()
        Return Encoding.ASCII.GetBytes(text & vbNullChar)
    End Function

    ''' <summary>
    ''' The 2-byte size counts itself, so an 18-byte body gives size 20.
    ''' </summary>
    Private Shared Function Item(data As Byte()) As Byte()
        Return Bytes(CUShort(data.Length + 2), data)
    End Function

    Private Shared Function Reader(data As Byte()) As BinaryReader
        Return New BinaryReader(New MemoryStream(data))
    End Function

    <Fact>
    Public Sub ItemIDList_GivesThePathTimesAndExtensionBlocksOfAFile()
        ' A version 8 file entry block (0xBEEF0004) with an MFT reference, long name at offset 42.
        Dim dirBlock = Bytes(CUShort(56), CUShort(8), &HBEEF0004, &H53CA4A6EUI, &H4A70UI, CUShort(42), CUShort(0),
                             &H5000000001234UL, 0UI, CUInt(ReparseTag.MountPoint), CUShort(0), 0UI, "Users", CUShort(20))
        ' A version 3 block with the long name at offset 20.
        Dim fileBlock = Bytes(CUShort(34), CUShort(3), &HBEEF0004, &H53CA4A6EUI, &H4A70UI, CUShort(20), CUShort(0), "a.txt", CUShort(20))
        ' Before each extension block, the directory and file items hold 18 bytes: type, a zero
        ' byte, a 4-byte size, a date, attributes and a 6-byte ANSI name. With their size word
        ' that makes 20, the value ending each block. The root item is 2 + 18 and the drive item 2
        ' + 1 + 4 + 18. A zero UShort ends the list.
        Dim data = Bytes(Item(Bytes(CByte(&H1F), CByte(&H50), MyComputer)),
                         Item(Bytes(CByte(&H2F), Ascii("C:\"), New Byte(17) {})),
                         Item(Bytes(CByte(&H31), CByte(0), 0UI, &H53CA4A6FUI, CShort(&H10), Ascii("USERS"), dirBlock)),
                         Item(Bytes(CByte(&H32), CByte(0), 5UI, &H53CA4A6FUI, CShort(&H20), Ascii("A.TXT"), fileBlock)),
                         CUShort(0))

        ' The list is given the total byte length of the data.
        Dim list As New ItemIDList(CUShort(data.Length))
        list.ReadFrom(Reader(data))
        Assert.Equal({ItemIDType.RootRegItem, ItemIDType.ComputerMisc, ItemIDType.FsDirectory, ItemIDType.FsFile}, list.Items.Select(Function(i) i.Type).ToArray())
        ' Rebuilding the PIDL must give back every input byte, terminator included.
        Assert.Equal(data, ToPIDLBytes(list))

        Dim details As New ItemIDListReader()
        details.ReadFromIDList(list.Items)
        Assert.Equal(MyComputer, details.ClsId)
        ' The path joins "C:\" with the long names from the extension blocks ("Users", "a.txt"),
        ' not the upper-case short names, using the platform's separator.
        Assert.Equal("C:\Users" & Path.DirectorySeparatorChar & "a.txt", details.FullPath)
        Assert.Equal(New DateTime(2017, 3, 14, 10, 30, 20), details.Created)
        Assert.Equal(New DateTime(2017, 3, 15, 10, 30, 20), details.LastModified)
        Assert.Equal(New DateTime(2017, 3, 16), details.Accessed)
        ' The file item's attribute word 0x20 is the Archive flag.
        Assert.Equal(FileAttributes.Archive, details.Attributes)

        ' Items(2) is the USERS directory, whose block holds the MFT reference.
        Dim br = Reader(list.Items(2).Data)
        br.BaseStream.Position = HiddenItemFinder.GetOffset(br)
        Dim blocks As New HiddenItems(Encoding.UTF8)
        Assert.True(blocks.TryRead(br))
        Dim folder = blocks.GetHiddenItem(Of HiddenItemFolderEx)()
        Assert.Equal(HiddenId.IdFolderEx, folder.Id)
        Assert.Equal("Users", folder.LongName)
        Assert.Equal(New DateTime(2017, 3, 14, 10, 30, 20), folder.DateCreated)
        ' The 8-byte reference splits into entry 0x1234 and sequence 5, as asserted.
        Assert.Equal(&H1234UL, folder.MftReference.EntryId)
        Assert.Equal(5US, folder.MftReference.SequenceNumber)
        Assert.Equal(ReparseTag.MountPoint, folder.MftReference.ReparseTag)
    End Sub

    <Fact>
    Public Sub HiddenItems_PicksTheReaderByBlockIdAndKeepsUnknownBlocksWhole()
        Dim written = New DateTime(2020, 1, 2, 3, 4, 5)
        Dim ticks = written.Ticks - New DateTime(1601, 1, 1).Ticks
        ' The first block is 36 bytes: size 2, version 2, signature 4, attributes 4 and three
        ' 8-byte FILETIMEs. The second is a 12-byte block with an unrecognized signature.
        Dim data = Bytes(CUShort(36), CUShort(1), &HBEEF0025, &H20, ticks, ticks, ticks,
                         CUShort(12), CUShort(0), &HBEEF9999, 7)
        Dim blocks As New HiddenItems(Encoding.UTF8)
        Assert.True(blocks.TryRead(Reader(data)))

        ' The unrecognized block becomes HiddenItemUnknown holding all of its 12 bytes, from
        ' offset 36.
        Assert.Equal(2, blocks.Count)
        Dim times = Assert.IsType(Of HiddenItem25)(blocks(0))
        Assert.Equal(FileAttributes.Archive, times.FileAttributes)
        Assert.Equal(written, times.AccessedTime)
        Dim unknown = Assert.IsType(Of HiddenItemUnknown)(blocks(1))
        Assert.Equal(data.Skip(36), unknown.Data)
        ' The Id is serialized as a full 8-digit hex string.
        Assert.Contains("""Id"":""0xBEEF9999""", JsonConvert.SerializeObject(unknown))

        ' Blocks 0024, 002B and 002C have readers of their own that keep the bytes whole.
        Dim raw = Bytes(CUShort(12), CUShort(0), &HBEEF0024, 1, CUShort(12), CUShort(0), &HBEEF002B, 2, CUShort(12), CUShort(0), &HBEEF002C, 3)
        Dim kept As New HiddenItems(Encoding.UTF8)
        Assert.True(kept.TryRead(Reader(raw)))
        ' Three 12-byte blocks each map to the type named by their signature.
        Assert.Equal({GetType(HiddenItem24), GetType(HiddenItem2B), GetType(HiddenItem2C)}, kept.Select(Function(i) i.GetType()))
        ' A recycle bin index record of the 280-byte layout: path, index, drive, deletion time, size.
        Dim entry As New RecycleDataEntry(Encoding.ASCII, 280)
        ' 260 path bytes + 4 (index) + 4 (drive) + 8 (FILETIME) + 4 (size) = 280. The path stops
        ' at its first NUL.
        Assert.True(entry.TryRead(Reader(Bytes(Encoding.ASCII.GetBytes("C:\a.txt".PadRight(260, vbNullChar)), 4, 2, ticks, 100UI))))
        Assert.Equal("C:\a.txt", entry.OriginalFilePath)
        Assert.Equal(written, entry.DeletedDate)
    End Sub

    <Fact>
    Public Sub ItemIDList_RejectsItemsLongerThanTheListOrTheData()
        ' The item's size word is 20 and the list ends two bytes later, at 22 bytes, but the list
        ' claims only 10. The outer exception wraps another InvalidItemIDListException.
        Dim overrun = Bytes(Item(New Byte(17) {}), CUShort(0))
        Dim ex = Assert.Throws(Of InvalidItemIDListException)(Sub() Call New ItemIDList(10).ReadFrom(Reader(overrun)))
        Assert.IsType(Of InvalidItemIDListException)(ex.InnerException)

        ' The size word claims 30 bytes while only 12 exist.
        Dim truncated = Bytes(CUShort(30), New Byte(9) {})
        Assert.Throws(Of InvalidItemIDListException)(Sub() Call New ItemIDList(CUShort(truncated.Length)).ReadFrom(Reader(truncated)))
    End Sub

    <Fact>
    Public Sub HexStringJsonConverter_WritesAndReadsTheFullWidthOfTheType()
        Dim converter As New HexStringJsonConverter()
        ' The digit count follows the type's width: 8 for a 32-bit ID or UInteger, zero-padded,
        ' and 2 for ItemIDType.
        Assert.Equal("""0xBEEF0004""", JsonConvert.SerializeObject(HiddenId.IdFolderEx, converter))
        Assert.Equal("""0x31""", JsonConvert.SerializeObject(ItemIDType.FsDirectory, converter))
        Assert.Equal("""0x00000014""", JsonConvert.SerializeObject(20UI, converter))
        Assert.Equal(HiddenId.IdFolderEx, JsonConvert.DeserializeObject(Of HiddenId)("""0xBEEF0004""", converter))
        ' A nullable enum target is parsed from the same hex form.
        Assert.Equal(ReparseTag.SymbolicLink, JsonConvert.DeserializeObject(Of ReparseTag?)("""0xA000000C""", converter))
    End Sub

    ''' <summary>An integer-named value: size, ID, reserved byte, then the typed value.</summary>
    Private Shared Function Value(id As UInteger, typed As Byte(), Optional reserved As Byte = 0) As Byte()
        ' The size counts the 4-byte size, the 4-byte ID and the reserved byte (9) plus the typed
        ' bytes.
        Return Bytes(CUInt(9 + typed.Length), id, reserved, typed)
    End Function

    Private Shared Function Storage(formatId As Guid, ParamArray values As Byte()()) As Byte()
        Dim body = values.SelectMany(Function(v) v).ToArray()
        ' 28 = 4-byte size + 4-byte signature + 16-byte format ID + the 4-byte zero ending the
        ' values, so the size covers the whole storage.
        Return Bytes(28 + body.Length, &H53505331UI, formatId, body, 0UI)
    End Function

    Private Shared Function Store(ParamArray storages As Byte()()) As Byte()
        Dim body = storages.SelectMany(Function(s) s).ToArray()
        ' The size field is body + 4, while the bytes written are body + 8 with the trailing zero.
        Return Bytes(CUInt(body.Length + 4), body, 0UI)
    End Function

    <Fact>
    Public Sub SerializedPropertyStore_ReadsIntegerAndStringNamedValues()
        Dim fileTime = New DateTime(2021, 6, 1, 12, 0, 0)
        ' 35 = size 4, name length 4, reserved 1, name 12 ("Owner" and NUL in UTF-16), type and
        ' padding 4, character count 4, and "me" with NUL 6.
        Dim named = Bytes(CUInt(4 + 4 + 1 + 12 + 4 + 4 + 6), 12, CByte(0), "Owner", CUShort(PropVariantType.VT_LPWSTR), CUShort(0), 3, "me")
        Dim data = Store(Storage(FormatId.Storage,
                                 Value(10, Bytes(CUShort(PropVariantType.VT_LPWSTR), CUShort(0), 6, "a.txt")),
                                 Value(12, Bytes(CUShort(PropVariantType.VT_UI8), CUShort(0), 1234UL)),
                                 Value(14, Bytes(CUShort(PropVariantType.VT_FILETIME), CUShort(0), fileTime.Ticks - New DateTime(1601, 1, 1).Ticks))),
                         Storage(FormatId.UserDefinedProperties, named))

        Dim props As New SerializedPropertyStore(Encoding.UTF8)
        Dim br = Reader(data)
        Assert.True(props.TryRead(br))
        ' The whole buffer must be consumed, including the zero terminators of the storages and
        ' the store.
        Assert.Equal(data.Length, br.BaseStream.Position)

        Assert.Equal(2, props.PropertyStorage.Count)
        Dim files = props.PropertyStorage(0)
        ' The format ID is shown as "Storage" and ID 10 as System.ItemNameDisplay.
        Assert.Equal("Storage", files.DisplayName)
        Assert.Equal({10UI, 12UI, 14UI}, files.Properties.Select(Function(p) p.Id))
        Assert.Equal("System.ItemNameDisplay", files.Properties(0).DisplayName)
        Assert.Equal("a.txt", files.Properties(0).TypedProperty.Value)
        Assert.Equal(PropVariantType.VT_UI8, files.Properties(1).TypedProperty.Type)
        Assert.Equal(1234UL, files.Properties(1).TypedProperty.Value)
        ' The FILETIME ticks come back as a DateTime.
        Assert.Equal(fileTime, files.Properties(2).TypedProperty.Value)

        Dim user = props.PropertyStorage(1).Properties.Single()
        Assert.Equal(PropertyKeyType.StringName, user.KeyType)
        Assert.Equal("Owner", user.Name)
        Assert.Equal("me", user.TypedProperty.Value)
    End Sub

    <Fact>
    Public Sub SerializedPropertyStore_ADamagedValueEndsItsSetAndTheNextSetStillReads()
        ' Value 12 has a nonzero reserved byte. Reading of the first set is expected to stop
        ' there, dropping 12 and 14 but keeping 13, while the SummaryInformation set still reads.
        ' Its string count 2 covers "T" and the NUL.
        Dim data = Store(Storage(FormatId.Storage,
                                 Value(13, Bytes(CUShort(PropVariantType.VT_UI4), CUShort(0), 32UI)),
                                 Value(12, Bytes(CUShort(PropVariantType.VT_UI4), CUShort(0), 5UI), reserved:=1),
                                 Value(14, Bytes(CUShort(PropVariantType.VT_UI4), CUShort(0), 6UI))),
                         Storage(FormatId.SummaryInformation, Value(2, Bytes(CUShort(PropVariantType.VT_LPWSTR), CUShort(0), 2, "T"))))

        Dim props As New SerializedPropertyStore(Encoding.UTF8)
        Assert.True(props.TryRead(Reader(data)))
        Assert.Equal({13UI}, props.PropertyStorage(0).Properties.Select(Function(p) p.Id))
        Assert.Equal("T", props.PropertyStorage(1).Properties.Single().TypedProperty.Value)
    End Sub

    <Fact>
    Public Sub TypedPropertyValue_ReadsOleLayoutsAndPadsToFourBytes()
        ' With flag 0x1000 the type is a vector: count 3, then three shorts (6 bytes). One zero
        ' short pads to a 4-byte boundary, so the next UInt32 must be &H7E57.
        Dim br = Reader(Bytes(CUShort(&H1000 Or PropVariantType.VT_I2), CUShort(0), 3UI, 1S, 2S, 3S, 0S, &H7E57UI))
        Dim vector As New TypedPropertyValue(65001)
        Assert.True(vector.TryRead(br))
        Assert.Equal(New Short() {1, 2, 3}, vector.Value)
        Assert.Equal(&H7E57UI, br.ReadUInt32())

        ' VT_CY counts ten-thousandths, alone or in a vector; VT_DECIMAL is reserved, scale, sign,
        ' Hi32, Lo64; a VT_CF size of 7 counts the format tag, so 3 data bytes and 1 padding byte follow.
        br = Reader(Bytes(CUShort(PropVariantType.VT_CY), CUShort(0), 123456789L,
                          CUShort(&H1000 Or PropVariantType.VT_CY), CUShort(0), 1UI, -25000L,
                          CUShort(PropVariantType.VT_DECIMAL), CUShort(0), 0S, CByte(2), CByte(&H80), 0, 12345L,
                          CUShort(PropVariantType.VT_CF), CUShort(0), 7, 3, CByte(1), CByte(2), CByte(3), CByte(0), &H7E57UI))
        ' VT_CY 123456789 / 10000 = 12345.6789, and the one-item vector −25000 / 10000 = −2.5. The
        ' DECIMAL has scale 2 and sign &H80 with Lo64 12345, giving −123.45. The VT_CF yields 3
        ' bytes, and the sentinel after the loop proves the padding was skipped.
        For Each expected In New Object() {12345.6789D, New Decimal() {-2.5D}, -123.45D, New Byte() {1, 2, 3}}
            Dim typed As New TypedPropertyValue(65001)
            Assert.True(typed.TryRead(br))
            Assert.Equal(expected, typed.Value)
        Next
        Assert.Equal(&H7E57UI, br.ReadUInt32())

        ' A nonzero padding word after the type makes TryRead return False.
        Assert.False(New TypedPropertyValue(65001).TryRead(Reader(Bytes(CUShort(PropVariantType.VT_I4), CUShort(1), 5))))
    End Sub

    <Fact>
    Public Sub DictionarySerializer_RoundTripsNestedValuesAndChecksTheKeyKind()
        Dim id = Guid.NewGuid()
        ' The dictionary mixes a string, a Long, a Guid, a Nothing and a nested list holding an
        ' Integer, a string and a byte array.
        Dim source As New Dictionary(Of String, Object) From {
            {"name", "disk"}, {"size", 512L}, {"id", id}, {"none", Nothing},
            {"list", New List(Of Object) From {1, "two", New Byte() {3}}}}
        Dim buffer = Utils.Serialization.DictionarySerializer.Serialize(source)
        Assert.Equal(Utils.Serialization.DictionaryType.StringKey, Utils.Serialization.DictionarySerializer.GetDictionaryType(buffer))

        Dim copy As Dictionary(Of String, Object) = Nothing
        Utils.Serialization.DictionarySerializer.Deserialize(buffer, copy)
        Assert.Equal("disk", copy("name"))
        Assert.Equal(512L, copy("size"))
        Assert.Equal(id, copy("id"))
        Assert.Null(copy("none"))
        Assert.Equal(New Object() {1, "two", New Byte() {3}}, DirectCast(copy("list"), List(Of Object)))

        Dim intKeys As Dictionary(Of Integer, Object) = Nothing
        ' A buffer written with string keys must not load into an Integer-keyed dictionary.
        Assert.Throws(Of InvalidDataException)(Sub() Utils.Serialization.DictionarySerializer.Deserialize(buffer, intKeys))
    End Sub
End Class
