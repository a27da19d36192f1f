''' <summary>
''' OLE compound files ([MS-CFB]) and property set streams ([MS-OLEPS]) built in memory.
''' </summary>
Public Class CompoundFileTests
    Private Shared ReadOnly Data As Byte() = Enumerable.Range(1, 100).Select(Function(i) CByte(i)).ToArray()
    ''' <summary>The mini stream lives in sectors 4 then 3, so mini sectors 7 and 8 are not adjacent.</summary>
    Private Shared ReadOnly MiniContainer As Integer() = {4, 3}

    Private Shared Sub Put(b() As Byte, offset As Integer, ParamArray values As Integer())
        For i = 0 To values.Length - 1
            System.BitConverter.GetBytes(values(i)).CopyTo(b, offset + 4 * i)
        Next
    End Sub

    Private Shared Sub Entry(b() As Byte, index As Integer, name As String, type As Byte, start As Integer, length As Integer, Optional right As Integer = -1, Optional child As Integer = -1)
        Dim o = 1024 + index * 128
        Encoding.Unicode.GetBytes(name, 0, name.Length, b, o)
        b(o + 64) = CByte((name.Length + 1) * 2) : b(o + 66) = type : b(o + 67) = 1
        Put(b, o + 68, -1, right, child)
        Put(b, o + 116, start, length)
    End Sub

    ''' <summary>
    ''' SummaryInformation with PID_CODEPAGE 1252, PID_TITLE "Café" (VT_LPSTR) and PID_PAGECOUNT 3 (VT_I4).
    ''' </summary>
    Private Shared Function SummaryInformation() As Byte()
        Dim s(111) As Byte
        s(0) = &HFE : s(1) = &HFF
        Put(s, 24, 1)
        Call New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9").ToByteArray().CopyTo(s, 28)
        Put(s, 44, 48)
        Put(s, 48, 64, 3, 1, 32, 2, 40, 14, 56)
        Put(s, 80, 2, 1252)
        Put(s, 88, 30, 5) : s(96) = &H43 : s(97) = &H61 : s(98) = &H66 : s(99) = &HE9
        Put(s, 104, 3, 3)
        Return s
    End Function

    ''' <summary>
    ''' Sector 0 FAT, 1 directory, 2 mini FAT, 3-4 mini stream. "Data" is 100 bytes in mini sectors 7, 8,
    ''' or, given a chain, bigLength bytes in those regular sectors.
    ''' </summary>
    Private Shared Function Build(Optional bigChain As Integer() = Nothing, Optional bigLength As Integer = 0) As Byte()
        Dim sectors = If(bigChain Is Nothing, 5, Math.Max(5, bigChain.Max() + 1))
        Dim b(512 * (sectors + 1) - 1) As Byte
        Dim sig As Byte() = {&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1}
        sig.CopyTo(b, 0)
        Put(b, 24, &H3003E, &H9FFFE, 6)
        Put(b, 44, 1, 1, 0, 4096, 2, 1, -2, 0, 0)
        For i = 1 To 108 : Put(b, 76 + 4 * i, -1) : Next
        For i = 0 To 127 : Put(b, 512 + 4 * i, -1) : Put(b, 1536 + 4 * i, -1) : Next
        Put(b, 512, -3, -2, -2, -2, 3)
        If bigChain IsNot Nothing Then
            For i = 0 To bigChain.Length - 1
                Put(b, 512 + 4 * bigChain(i), If(i = bigChain.Length - 1, -2, bigChain(i + 1)))
                Array.Copy(Big(bigLength), 512 * i, b, 512 * (bigChain(i) + 1), Math.Min(512, bigLength - 512 * i))
            Next
        End If

        Dim ps = SummaryInformation()
        Entry(b, 0, "Root Entry", 5, MiniContainer(0), 1024, child:=1)
        Entry(b, 1, "Data", 2, If(bigChain Is Nothing, 7, bigChain(0)), If(bigChain Is Nothing, 100, bigLength), right:=2)
        Entry(b, 2, ChrW(5) & "SummaryInformation", 2, 0, ps.Length)
        Put(b, 1536, 1, -2, -1, -1, -1, -1, -1, 8, -2)
        For Each m In {New With {.Bytes = ps, .Chain = {0, 1}}, New With {.Bytes = Data, .Chain = {7, 8}}}
            For i = 0 To m.Chain.Length - 1
                Dim id = m.Chain(i)
                Array.Copy(m.Bytes, 64 * i, b, 512 * (MiniContainer(id \ 8) + 1) + 64 * (id Mod 8), Math.Min(64, m.Bytes.Length - 64 * i))
            Next
        Next
        Return b
    End Function

    ''' <summary>A property set stream of one section holding each property ID with its typed value.</summary>
    Private Shared Function PropertyStream(ParamArray props As (Id As Integer, Value As Byte())()) As Byte()
        Dim s(47 + 8 + 8 * props.Length) As Byte
        s(0) = &HFE : s(1) = &HFF
        Put(s, 24, 1)
        Put(s, 44, 48)
        Dim offset = 8 + 8 * props.Length
        Put(s, 52, props.Length)
        For i = 0 To props.Length - 1
            Put(s, 56 + 8 * i, props(i).Id, offset)
            offset += props(i).Value.Length
        Next
        Put(s, 48, offset)
        Return s.Concat(props.SelectMany(Function(p) p.Value)).ToArray()
    End Function

    ''' <summary>A 4-byte type, then the little-endian bytes of each part.</summary>
    Private Shared Function Typed(type As Integer, ParamArray parts As Object()) As Byte()
        Using ms As New MemoryStream(), w As New BinaryWriter(ms)
            w.Write(type)
            For Each p In parts : w.Write(p) : Next
            w.Flush()
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Big(length As Integer) As Byte()
        Return Enumerable.Range(0, length).Select(Function(i) CByte((i * 7) Mod 251)).ToArray()
    End Function

    Private Shared Function ReadAll(s As Stream) As Byte()
        Return DirectCast(s, MemoryStream).ToArray()
    End Function

    <Fact>
    Public Sub Open_ListsEntries()
        Using cf As New CompoundFile(New MemoryStream(Build()))
            Assert.Equal({"Root Entry", "Data", ChrW(5) & "SummaryInformation"}, cf.DirectoryEntries.Select(Function(e) e.Name))
            Assert.Equal({"Root", "Stream", "Stream"}, cf.DirectoryEntries.Select(Function(e) e.Type.ToString()))
            Assert.True(cf.ContainsPropertySet("SummaryInformation"))
        End Using

        ' 32768 FAT sectors address 4194304 sectors of 512 bytes: 2 GiB, past Integer.
        Dim big = Build()
        Put(big, 44, 32768)
        ReDim Preserve big(512 * 32769 - 1)
        Using cf As New CompoundFile(New MemoryStream(big))
            Assert.Equal(2147483648L, cf.PhysicalLength)
        End Using
    End Sub

    <Fact>
    Public Sub GetStream_ReadsMiniStreamAcrossContainerSectors()
        Using cf As New CompoundFile(New MemoryStream(Build()))
            Assert.Equal(Data, ReadAll(cf.GetStream("Data")))
        End Using
    End Sub

    <Fact>
    Public Sub PropertySet_DecodesSummaryInformation()
        Using cf As New CompoundFile(New MemoryStream(Build()))
            Dim entry = cf.DirectoryEntries.Single(Function(e) e.IsPropertySet)
            Assert.Equal("SummaryInformation", entry.GetPropertySetName())
            Dim store As New PropertySetStore()
            store.ReadFrom(cf.GetStream(entry))
            Dim section = store.PropertySets.Single()
            Assert.Equal(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9"), section.FMTID)
            ' The code page is taken out of the properties and decodes the VT_LPSTR that follows it.
            Assert.Equal(1252, section.CodePage)
            Assert.Equal({2, 14}, section.Properties.Keys)
            Assert.Equal("Café", section.Properties(2).Data)
            Assert.Equal(3, section.Properties(14).Data)
        End Using

        ' Code page 65001 is the VT_I2 -535 and also decodes VT_BSTR; VT_CY counts ten-thousandths and
        ' VT_DECIMAL is reserved, scale, sign, Hi32, Lo64.
        Dim other As New PropertySetStore()
        other.ReadFrom(PropertyStream((1, Typed(2, &HFDE9S, 0S)), (2, Typed(8, 6, Encoding.UTF8.GetBytes("Café" & vbNullChar), 0S)),
                                      (3, Typed(6, 123456789L)), (4, Typed(14, 0S, CByte(2), CByte(&H80), 0, 12345L))))
        Dim utf8 = other.PropertySets.Single()
        Assert.Equal(65001, utf8.CodePage)
        Assert.Equal(New Object() {"Café", 12345.6789D, -123.45D}, utf8.Properties.Values.Select(Function(p) p.Data))
    End Sub

    <Theory>
    <InlineData("signature")>
    <InlineData("sector shift")>
    <InlineData("FAT count")>
    <InlineData("short")>
    Public Sub Open_RefusesMalformedHeader(fault As String)
        Dim b = Build()
        Select Case fault
            Case "signature" : b(0) = 0
            Case "sector shift" : b(30) = 8
            Case "FAT count" : Put(b, 44, 100)
            Case "short" : ReDim Preserve b(299)
        End Select
        Assert.ThrowsAny(Of CFException)(Sub() Call New CompoundFile(New MemoryStream(b)).Dispose())
    End Sub

    <Fact>
    Public Sub GetStream_FollowsFatChainForStreamsAtCutOff()
        ' 4300 bytes: at or over the 4096 cut-off, so in regular sectors, out of order, the last one partly used.
        Dim chain = {9, 5, 6, 12, 7, 8, 10, 11, 13}
        Using cf As New CompoundFile(New MemoryStream(Build(chain, 4300)))
            Assert.Equal(Big(4300), ReadAll(cf.GetStream("Data")))
        End Using
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub GetStream_RefusesCorruptChains(fat As Boolean)
        Dim b As Byte()
        If fat Then
            ' Sector 6 points back to 5: the chain loops.
            b = Build({5, 6}, 5000)
            Put(b, 512 + 4 * 6, 5)
        Else
            ' The mini FAT has 128 entries; the stream starts at 200.
            b = Build()
            Put(b, 1024 + 128 + 116, 200)
        End If
        Using cf As New CompoundFile(New MemoryStream(b))
            Assert.Throws(Of CFCorruptedFileException)(Function() cf.GetStream("Data"))
        End Using
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(24)>
    Public Sub PropertySetStore_RefusesBadStream(offset As Integer)
        ' Offset 0: byte order mark not FFFE; offset 24: zero sections.
        Dim s = SummaryInformation()
        Put(s, offset, 0)
        Assert.Throws(Of InvalidPropertySetExeception)(Sub() Call New PropertySetStore().ReadFrom(s))
    End Sub
End Class
