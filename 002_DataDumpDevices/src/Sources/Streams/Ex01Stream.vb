Imports System.IO
Imports System.Text

Namespace Global.DD.Sources.Streams

    ''' <summary>
    ''' Reads an EnCase Ex01 (EWF2) image, all its segment files, as the media it holds.
    ''' </summary>
    ''' <remarks>
    ''' A segment file starts with a 32-byte header (signature, compression method, segment number)
    ''' followed by sections, each ending with a 64-byte descriptor that points back to the one
    ''' before. The device information gives the media size, the case data the chunk size, and each
    ''' sector table the offset, size and flags of its chunks. "next" ends a segment file, "done"
    ''' the image.
    ''' </remarks>
    Friend NotInheritable Class Ex01Stream
        Inherits ChunkedStream

        Private Const DescriptorSize As Integer = 64

        ''' <summary>Section types, held in the Tag of their descriptor.</summary>
        Friend Enum LinkTag As Integer
            DeviceInformation = &H1
            CaseData = &H2
            SectorData = &H3
            SectorTable = &H4
            ErrorTable = &H5
            SessionTable = &H6
            IncrementData = &H7
            MD5Hash = &H8
            SHA1Hash = &H9
            RestartData = &HA
            EncryptionKeys = &HB
            MemoryExtentsTable = &HC
            [Next] = &HD
            FinalInformation = &HE
            Done = &HF
            AnalyticalData = &H10
            SingleFilesData = &H20
            SingleFilesTable = &H21
            SingleFilesMD5Table = &H22
            SingleFilesExtentsTable = &H23
        End Enum

        ''' <summary>The 64-byte descriptor that ends each section.</summary>
        Friend Structure LinkRecord
            Public Tag As UInteger
            ''' <summary>0x1: MD5Hash is set; 0x2: the data is encrypted.</summary>
            Public Flags As UInteger
            ''' <summary>Where the descriptor of the previous section starts; 0 for the first.</summary>
            Public [Next] As ULong
            ''' <summary>The size of the section's data, its padding included.</summary>
            Public DataSize As ULong
            Public RecordSize As UInteger
            Public PadSize As UInteger
            Public MD5Hash As Byte()
            Public ReservedNull As UInteger()
            Public Adler32 As UInteger
        End Structure

        Public Sub New(path As String)
            Dim folder As String = IO.Path.GetDirectoryName(path)
            Dim baseName As String = IO.Path.GetFileNameWithoutExtension(path)
            Dim currentPath As String = path
            Dim bytesPerSector As Long = 0
            Dim sectorCount As Long = 0
            Dim sectorsPerChunk As Long = 0

            Try
                Do
                    Dim reader As BinaryReader = OpenSegment(currentPath)
                    Dim kind As ImageType
                    Select Case reader.ReadInt64()
                        Case 36321323789997637 : kind = ImageType.Ex01
                        Case 36321323789993292 : kind = ImageType.L01
                        Case Else : Throw New InvalidImageException(currentPath)
                    End Select
                    reader.ReadUInt16()
                    Dim compression As Integer = reader.ReadUInt16()
                    Dim segment As Integer = CInt(reader.ReadUInt32())

                    ' The chain runs from the last descriptor of the file back to the first, so it
                    ' is stacked to be read forward.
                    Dim records As New Stack(Of Long)
                    Dim position As Long = reader.BaseStream.Length - DescriptorSize
                    Do
                        records.Push(position)
                        reader.BaseStream.Position = position + 8
                        position = reader.ReadInt64()
                    Loop While position > 0 AndAlso position < records.Peek()

                    Dim tag As LinkTag
                    For Each record As Long In records
                        reader.BaseStream.Position = record
                        tag = CType(reader.ReadInt32(), LinkTag)
                        reader.ReadUInt32()
                        reader.ReadUInt64()
                        Dim size As Long = reader.ReadInt64()
                        Dim start As Long = record - size

                        Select Case tag
                            Case LinkTag.DeviceInformation
                                Dim values As Dictionary(Of String, String) = ReadObject(reader, start, size, compression)
                                sectorCount = Long.Parse(values("ts"))
                                bytesPerSector = Long.Parse(values("bp"))
                            Case LinkTag.CaseData
                                sectorsPerChunk = Long.Parse(ReadObject(reader, start, size, compression)("sb"))
                            Case LinkTag.SectorTable
                                ReadTable(reader, start)
                        End Select
                    Next

                    If tag <> LinkTag.Next Then Exit Do
                    currentPath = IO.Path.Combine(folder, baseName & ExtensionHelper.GetFileExtension(segment + 1, kind))
                Loop
                If sectorsPerChunk * bytesPerSector <= 0 Then Throw New InvalidImageException(path)
            Catch
                Dispose()
                Throw
            End Try

            ChunkSize = CInt(sectorsPerChunk * bytesPerSector)
            ImageLength = sectorCount * bytesPerSector
        End Sub

        ''' <summary>
        ''' Adds the chunks of a sector table: a 32-byte header that gives the number of entries,
        ''' then 16 bytes an entry: offset in the segment file, size and flags (0x1 compressed,
        ''' 0x4 with 0x1: filled with the 8-byte pattern held as offset).
        ''' </summary>
        Private Sub ReadTable(reader As BinaryReader, start As Long)
            reader.BaseStream.Position = start + 8
            Dim count As Integer = reader.ReadInt32()
            reader.BaseStream.Position = start + 32

            For i As Integer = 1 To count
                Dim offset As Long = reader.ReadInt64()
                Dim size As Long = reader.ReadUInt32()
                Dim flags As UInteger = reader.ReadUInt32()
                Chunks.Add(New Chunk With {
                    .Segment = Segments.Count - 1,
                    .Offset = offset,
                    .Size = size,
                    .Compressed = (flags And 1UI) <> 0,
                    .Fill = (flags And 5UI) = 5UI
                })
            Next
        End Sub

        ''' <summary>
        ''' Reads the attributes of a serialized object: UTF-16 text, zlib-compressed when the
        ''' segment's compression method is 1, whose lines are the number of objects, the object's
        ''' name, its tab-separated tags and their values.
        ''' </summary>
        Private Shared Function ReadObject(reader As BinaryReader, start As Long, size As Long, compression As Integer) As Dictionary(Of String, String)
            reader.BaseStream.Position = start
            Dim data As Byte() = reader.ReadBytes(CInt(size))
            If compression = 1 Then data = Inflate(data)

            Dim lines As String() = Encoding.Unicode.GetString(data).TrimStart(ChrW(&HFEFF)).Split(ChrW(10))
            Dim tags As String() = lines(2).Split(ChrW(9))
            Dim values As String() = lines(3).Split(ChrW(9))
            Dim result As New Dictionary(Of String, String)
            For i As Integer = 0 To Math.Min(tags.Length, values.Length) - 1
                result(tags(i).Trim()) = values(i).Trim()
            Next
            Return result
        End Function

    End Class

End Namespace
