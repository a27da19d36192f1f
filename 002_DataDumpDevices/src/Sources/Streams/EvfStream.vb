Imports System.IO
Imports System.Text

Namespace Global.DD.Sources.Streams

    ''' <summary>
    ''' Reads an EnCase (EWF, E01) image, all its segment files, as the media it holds.
    ''' </summary>
    ''' <remarks>
    ''' A segment file starts with a 13-byte header (signature, segment number) followed by
    ''' sections, each with a 76-byte header that gives its type and the offset of the next one.
    ''' "volume" (or "disk") gives the chunk and media size, each "table" the offsets of the chunks
    ''' in the "sectors" section before it, the top bit of an offset telling a compressed chunk.
    ''' "next" ends a segment file, "done" the image.
    ''' </remarks>
    Friend NotInheritable Class EvfStream
        Inherits ChunkedStream

        Private Const SectionHeaderSize As Integer = 76

        Public Sub New(path As String)
            Dim folder As String = IO.Path.GetDirectoryName(path)
            Dim baseName As String = IO.Path.GetFileNameWithoutExtension(path)
            Dim currentPath As String = path
            Dim bytesPerSector As Long = 0
            Dim sectorCount As Long = 0
            Dim sectionType As EvfSectionType

            Try
                Do
                    Dim reader As BinaryReader = OpenSegment(currentPath)
                    Dim signature As Long = reader.ReadInt64()
                    If signature <> 71787170167674437 AndAlso signature <> 71787170167674444 Then Throw New InvalidImageException(currentPath)
                    reader.ReadByte()
                    Dim segment As Integer = reader.ReadUInt16()

                    Dim offset As Long = 13
                    Dim sectorsEnd As Long = 0
                    Do
                        reader.BaseStream.Position = offset
                        Dim name As String = Encoding.ASCII.GetString(reader.ReadBytes(16)).TrimEnd(ChrW(0)).ToLowerInvariant()
                        Dim nextOffset As Long = reader.ReadInt64()
                        Dim size As Long = reader.ReadInt64()
                        reader.BaseStream.Position = offset + SectionHeaderSize
                        sectionType = GetEvfSectionType(name)

                        Select Case name
                            Case "volume", "disk"
                                reader.ReadInt32()
                                reader.ReadInt32()
                                Dim sectorsPerChunk As Integer = reader.ReadInt32()
                                bytesPerSector = reader.ReadInt32()
                                ChunkSize = CInt(sectorsPerChunk * bytesPerSector)
                                ' The 94-byte layout of the first EWF version holds a 32-bit count.
                                sectorCount = If(size - SectionHeaderSize > 94, reader.ReadInt64(), reader.ReadUInt32())
                            Case "sectors"
                                sectorsEnd = offset + size
                            Case "table"
                                ReadTable(reader, offset, If(sectorsEnd > 0, sectorsEnd, offset + size))
                        End Select

                        If sectionType = EvfSectionType.Table OrElse sectionType = EvfSectionType.EvF Then Exit Do
                        If nextOffset <= offset OrElse nextOffset >= reader.BaseStream.Length Then Throw New InvalidImageException(currentPath)
                        offset = nextOffset
                    Loop

                    If sectionType = EvfSectionType.EvF Then Exit Do
                    currentPath = IO.Path.Combine(folder, baseName & ExtensionHelper.GetFileExtension(segment + 1, ImageType.Evf))
                Loop
                If ChunkSize <= 0 Then Throw New InvalidImageException(path)
            Catch
                Dispose()
                Throw
            End Try

            ImageLength = sectorCount * bytesPerSector
        End Sub

        ''' <summary>
        ''' Adds the chunks of a table section. Each entry is a 32-bit offset from the table's base
        ''' offset; a chunk ends where the next one starts, and the last one at dataEnd: the end of
        ''' the sectors section before the table or, in images without one, of the table itself.
        ''' </summary>
        Private Sub ReadTable(reader As BinaryReader, offset As Long, dataEnd As Long)
            Dim count As Integer = reader.ReadInt32()
            reader.ReadInt32()
            Dim baseOffset As Long = reader.ReadInt64()
            reader.BaseStream.Position = offset + SectionHeaderSize + 24

            Dim entries(count - 1) As UInteger
            For i As Integer = 0 To count - 1
                entries(i) = reader.ReadUInt32()
            Next

            For i As Integer = 0 To count - 1
                Dim start As Long = baseOffset + (entries(i) And &H7FFFFFFFUI)
                Dim [end] As Long = If(i < count - 1, baseOffset + (entries(i + 1) And &H7FFFFFFFUI), dataEnd)
                Chunks.Add(New Chunk With {
                    .Segment = Segments.Count - 1,
                    .Offset = start,
                    .Size = [end] - start,
                    .Compressed = (entries(i) And &H80000000UI) <> 0
                })
            Next
        End Sub

        ''' <summary>
        ''' Tells the sections that end a walk through the segment files by their lower-case name.
        ''' </summary>
        Public Shared Function GetEvfSectionType(name As String) As EvfSectionType
            Select Case name
                Case "next" : Return EvfSectionType.Table
                Case "hash" : Return EvfSectionType.Hash
                Case "done" : Return EvfSectionType.EvF
                Case Else : Return EvfSectionType.Other
            End Select
        End Function

    End Class

End Namespace
