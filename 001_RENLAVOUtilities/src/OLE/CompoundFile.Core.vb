Imports System.IO
Imports RENLAVO.Utilities.IO
Imports Microsoft.Win32.SafeHandles

Namespace OLE
Partial Public Class CompoundFile

#Region "Construction & opening"

    ''' <summary>
    ''' Initialises a new instance of the CompoundFile class.
    ''' </summary>
    ''' <param name="filePath">Path to the file to open.</param>
    Public Sub New(ByVal filePath As String)
        OpenAndRead(filePath)
    End Sub

    ''' <summary>
    ''' Initialise a new instance of the CompoundFile class.
    ''' </summary>
    ''' <param name="stream">The stream to open.</param>
    Public Sub New(ByVal stream As Stream)
        OpenAndRead(stream, 0)
    End Sub

    ''' <summary>
    ''' Initialise a new instance from a stream within another CompoundFile - implies 
    ''' that the file format is nested within another, and the stream offset is non-zero.
    ''' </summary>
    Public Sub New(ByVal stream As Stream, ByVal offset As Long)
        OpenAndRead(stream, offset)
    End Sub

    ''' <summary>
    ''' Opens a compound file using a filename/path and reads the header
    ''' sectors and fat.
    ''' </summary>
    ''' <param name="fullPath">File to open.</param>
    Private Sub OpenAndRead(ByVal fullPath As String)
        Dim handleToFile As SafeFileHandle

        If String.IsNullOrEmpty(fullPath) Then
            Throw New CFException("No file path was specified.")
        End If

        ' Set the file path
        m_FullPath = fullPath

        Try
            If Not PathHelper.HasLongPathPrefix(fullPath) Then
                fullPath = PathHelper.AddLongPathPrefix(fullPath)
            End If

            handleToFile = NativeMethods.CreateFile(fullPath, NativeConstants.EFileAccess.GenericRead, NativeConstants.EFileShare.Read, IntPtr.Zero, NativeConstants.ECreationDisposition.OpenExisting, 0, IntPtr.Zero)
            If handleToFile.IsInvalid Then
                Throw New IOException(String.Format("The file could not be opened. The error code returned was: ""{0}""", NativeMethods.GetLastError()))
            End If
            Dim fstream As New FileStream(handleToFile, FileAccess.Read)
            fstream.Seek(0, SeekOrigin.Begin)

            OpenAndRead(fstream)
        Catch ex As Exception
            ' A constructor that throws is never disposed, so the file handle is closed before rethrowing.
            If handleToFile IsNot Nothing Then handleToFile.Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads from a given stream. The total size of the stream is known.
    ''' </summary>
    Private Sub OpenAndRead(ByVal streamIn As Stream, ByVal offset As Long)
        ' Set the stream offset to the start of the stream.
        streamIn.Seek(offset, SeekOrigin.Begin)
        m_streamOffset = offset

        OpenAndRead(streamIn)
    End Sub

    ''' <summary>
    ''' Read from a stream.
    ''' </summary>
    Private Sub OpenAndRead(ByVal streamIn As Stream)
        If streamIn Is Nothing Then
            Throw New CFException("No stream was supplied.")
        End If
        If streamIn.CanSeek = False Then
            Throw New CFException("The stream does not support seeking.")
        End If
        If streamIn.Length = 0 Then
            Throw New CFException("The file length is zero.")
        End If

        Try
            ' Create new objects to hold info
            m_Header = New CompoundHeader()
            m_DirectoryEntries = New List(Of DirectoryEntry)()
            m_FileStream = streamIn
            ' Get the file length which needs to be calculated before any sector reading occurs
            m_FileLength = streamIn.Length

            ' Read the header sector and then the fat sectors into an array
            m_Header.Read(streamIn)

            ' Set local properties from values in header.
            m_SectorLength = 1 << m_Header.SectorLengthPower
            m_ShortSectorLength = 1 << m_Header.ShortSectorLengthPower
            m_sectorIDsPerSector = m_SectorLength \ 4
            m_maxAddressableSector = m_Header.FatSectorCount * m_sectorIDsPerSector
            ' Capacity of mini fat to short sectors is sector length divided by short sector length
            m_shortSectorFac = m_SectorLength \ m_ShortSectorLength

            ' Populate the normal fat
            m_Fat = New List(Of Integer)(m_maxAddressableSector)
            Dim index As Integer
            For index = 0 To m_maxAddressableSector - 1
                m_Fat.Add(-1)
            Next

            If Not ReadFatSectors() Then
                Throw New CFCorruptedFileException("The file is corrupted: the FAT sectors run past the end of the file.")
            End If

            ' Read directory entries
            ReadDirectoryEntries()

            ' Read in minifat
            If m_DirectoryEntries.Count <> 0 Then
                ReadMiniFatSectors()
            End If

            ' At this point Root Entry has been populated.
        Catch ex As Exception
            ' Rethrow
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Populate the Fat array with sector ids in order - overwrites any previous which 
    ''' may have been read from a master fat
    ''' </summary>
    Private Function ReadFatSectors() As Boolean
        Dim cache As List(Of Integer)
        Dim sourceEntry As Integer
        Dim entry As Integer
        Dim fatIndex As Integer
        Dim index As Integer
        Dim lastIndex As Integer

        ' Create binaryReader to load numbers from the stream.
        Dim blockReader As New BinaryReader(m_FileStream)

        cache = GetMasterFatSectorChain()
        lastIndex = m_Fat.Count - 1

        For entry = 0 To cache.Count - 1
            sourceEntry = cache(entry)
            Dim loc As Long = SectorIdToAbsoluteOffset(sourceEntry)

            If loc + m_SectorLength > m_FileLength Then
                ' A FAT sector that runs past the end of the stream means the file is corrupt.
                Return False
            End If

            ' Position in the appropriate place in the stream
            blockReader.BaseStream.Seek(loc, SeekOrigin.Begin)

            For index = 0 To m_sectorIDsPerSector - 1
                If index > lastIndex Then
                    Exit For
                End If

                ' Sequentially fill the FAT slots; zero or self-referencing entries end the chain
                Dim val As Integer = blockReader.ReadInt32()
                If val = 0 OrElse val = fatIndex Then
                    val = -2
                End If

                m_Fat(fatIndex) = val
                fatIndex += 1
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Reads mini fat sectors from the parent file into the m_MiniFat field.
    ''' </summary>
    Private Sub ReadMiniFatSectors()
        ' Create an array of sectorIDs which the MiniFat data resides in. Length will equal number of sectors
        ' containing official FAT data.
        Dim miniFatSectors As List(Of Integer) = GetSectorChain(m_Header.MiniFatSectorID, SectorChainKind.FAT)

        m_MiniFat = New List(Of Integer)()

        Dim miniFatStream As Stream = GetStream(miniFatSectors)

        Dim miniFatStreamReader As New BinaryReader(miniFatStream)
        Dim fileMiniFatLength As Long = miniFatStreamReader.BaseStream.Length
        miniFatStreamReader.BaseStream.Seek(0, SeekOrigin.Begin)

        ' If we get to the end of the stream then we exit.
        While miniFatStreamReader.BaseStream.Position + 4 <= fileMiniFatLength
            m_MiniFat.Add(miniFatStreamReader.ReadInt32())
        End While
    End Sub

    ''' <summary>
    ''' Gets a list of ids to sectors in the chain.
    ''' </summary>
    ''' <param name="startSectorId">The starting index of the chain.</param>
    ''' <param name="chainType">The refers to the chain type required.</param>
    ''' <returns>A List of relevant sector ids, contained in List(Of System.Int32) 
    ''' objects.</returns>
    Private Function GetSectorChain(ByVal startSectorId As Integer, ByVal chainType As SectorChainKind) As List(Of Integer)
        Select Case chainType
            Case SectorChainKind.FAT
                Return GetFatSectorChain(startSectorId)
            Case SectorChainKind.MINI
                Return GetMiniFatSectorChain(startSectorId)
            Case SectorChainKind.MASTERFAT
                Return GetMasterFatSectorChain()
            Case SectorChainKind.DIFAT
                Return GetDiFatSectorChain()
            Case Else
                Throw New CFCorruptedFileException("Unknown sector chain type.")
        End Select
    End Function

    ''' <summary>
    ''' Get a List of ids representing a chain of sectors from the FAT.
    ''' </summary>
    Private Function GetFatSectorChain(ByVal startSectorId As Integer) As List(Of Integer)
        Dim FatSectorCache As New List(Of Integer)()

        Dim fatEntry As Integer = startSectorId
        While fatEntry <> -2 AndAlso fatEntry <> -1
            If fatEntry < 0 OrElse fatEntry >= m_Fat.Count Then
                Throw New CFCorruptedFileException("The file is corrupted: a FAT sector id is out of range.")
            End If
            ' A chain can never hold more sectors than the FAT addresses; more means a loop.
            If FatSectorCache.Count >= m_Fat.Count Then
                Throw New CFCorruptedFileException("The file is corrupted: a FAT sector chain loops.")
            End If
            FatSectorCache.Add(fatEntry)
            fatEntry = m_Fat(fatEntry)
        End While

        Return FatSectorCache
    End Function

    ''' <summary>
    ''' Gets a list of ids representing a chain of sectors from MiniFat - e.g. for short sectors.
    ''' </summary>
    Private Function GetMiniFatSectorChain(ByVal startSectorId As Integer) As List(Of Integer)
        Dim sectorCache As New List(Of Integer)()

        Dim fatEntry As Integer = startSectorId
        Dim lastEntry As Integer

        While fatEntry <> -2 AndAlso fatEntry <> -1
            If m_MiniFat Is Nothing OrElse fatEntry < 0 OrElse fatEntry >= m_MiniFat.Count Then
                Throw New CFCorruptedFileException("The file is corrupted: a mini FAT sector id is out of range.")
            End If
            ' A chain can never hold more sectors than the mini FAT addresses; more means a loop.
            If sectorCache.Count >= m_MiniFat.Count Then
                Throw New CFCorruptedFileException("The file is corrupted: a mini FAT sector chain loops.")
            End If
            ' First element should be the start id
            sectorCache.Add(fatEntry)
            lastEntry = fatEntry
            fatEntry = m_MiniFat(fatEntry)

            ' Trap for corruption I have come across, causing an infinite loop
            If fatEntry = lastEntry Then
                Exit While
            End If
        End While

        Return sectorCache
    End Function

    ''' <summary>
    ''' Gets the master fat sector chain.
    ''' </summary>
    Private Function GetMasterFatSectorChain() As List(Of Integer)
        Dim masterFatSectors As New List(Of Integer)()

        ' Set to the fatentry to -2 which can never exist.
        Dim fatEntry As Integer = -2

        ' Get the difatsectors
        Dim diFatSectors As List(Of Integer) = GetDiFatSectorChain()

        ' Widen array - add entries in header first, then add those from diFatSectors
        Dim index As Integer = 0
        While index < m_Header.FatSectorCount AndAlso index < 109
            fatEntry = m_Header.FatSectorID1stLocation(index)
            masterFatSectors.Add(fatEntry)

            index += 1
        End While

        ' Spins through the given block, and records ints in the masteFatSector until we get -1's. -1
        ' entries will only be in the end of this stream if they are there at all.
        If diFatSectors.Count > 0 Then
            ' Creates a new stream representing the sectors within the fat
            Dim blockReader As New BinaryReader(m_FileStream)

            Dim totalSectorsRead As Integer = 109
            Dim sectorIDsPerSectorIndex As Integer = m_SectorLength \ 4 - 1
            Dim difatSectorCount As Integer = diFatSectors.Count - 1

            ' Cycle through all the diFatSectors - which are given without needing the ordering done in the Fat chain stage - 
            ' they each link to the other with the last pointing to terminal located in the header.
            For index = 0 To difatSectorCount
                fatEntry = diFatSectors(index)
                blockReader.BaseStream.Seek(SectorIdToAbsoluteOffset(fatEntry), SeekOrigin.Begin)

                ' The last entry of each DIFAT sector points to the next DIFAT sector, so it is not read here.
                Dim sectorIndex As Integer
                For sectorIndex = 0 To sectorIDsPerSectorIndex - 1
                    fatEntry = blockReader.ReadInt32()

                    ' To cut out extraneous -1's from entries in the end of the diFatSector
                    If totalSectorsRead >= m_Header.FatSectorCount Then
                        Exit For
                    End If

                    masterFatSectors.Add(fatEntry)
                    totalSectorsRead += 1
                Next
            Next
        End If

        Return masterFatSectors
    End Function

    ''' <summary>
    ''' Gets a sector chain (list of ids) representing the DIFAT and using the header's master FAT 
    ''' sector id as a starting point.
    ''' </summary>
    Private Function GetDiFatSectorChain() As List(Of Integer)
        Dim diFatSectors As New List(Of Integer)()

        ' Set to the fatentry to -2 which can never exist.
        Dim fatEntry As Integer = -2

        If m_Header.MasterFatSectorCount = 0 Then
            Return diFatSectors
        End If

        ' Create stream with all difat sector numbers in it
        Dim blockReader As New BinaryReader(m_FileStream)
        fatEntry = m_Header.MasterFatSectorID

        diFatSectors.Add(fatEntry) ' Add the first block since fatEntry starts at the first item in the subsequent difat sectors.

        Dim loopIndex As Integer = 1
        While True
            ' Easy to reach the end of blockReader/fileStream here
            blockReader.BaseStream.Seek(SectorIdToAbsoluteOffset(fatEntry) + m_SectorLength - 4, SeekOrigin.Begin)
            fatEntry = blockReader.ReadInt32()

            ' The index is used to stop runaway loops.
            If fatEntry = -1 OrElse fatEntry = -2 OrElse loopIndex >= m_Header.MasterFatSectorCount Then
                Exit While
            End If

            diFatSectors.Add(fatEntry)
            loopIndex += 1
        End While

        Return diFatSectors
    End Function

    ''' <summary>
    ''' Reads the directory entries stream into the internal list object.
    ''' </summary>
    Private Sub ReadDirectoryEntries()
        Dim blockDirectorys As List(Of Integer) = GetSectorChain(m_Header.DirectorySectorID, SectorChainKind.FAT)
        ' If DirectorySectorID is -2, i.e. does not exist. This appears to be a corrupted file.
        If m_Header.DirectorySectorID = -2 Then
            m_Header.DirectorySectorID = blockDirectorys(0)
        End If

        ' The block is made up of a series of directory entries - therefore we create a stream object based 
        ' on that information.
        Dim blockStream As Stream = GetStream(blockDirectorys)

        ' Read in directory entries from stream
        blockStream.Seek(0, SeekOrigin.Begin)
        Dim dirEntry As DirectoryEntry

        While blockStream.Position < blockDirectorys.Count * m_SectorLength
            dirEntry = New DirectoryEntry()
            dirEntry.Read(blockStream)

            ' Insert directory name 
            If Not String.IsNullOrEmpty(dirEntry.Name) Then
                m_DirectoryEntries.Add(dirEntry)
            End If
        End While
    End Sub

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Calculate base position of requisite sector in bytes.
    ''' </summary>
    Private Function GetStreamPosition(ByVal sectorCount As Integer, ByVal bytesPerSector As Integer, ByVal length As Long) As Long
        Return length - (CLng(sectorCount) * bytesPerSector)
    End Function

    ''' <summary>
    ''' Given a list of ids representing a stream, this method will return a substream 
    ''' using the default sector length (given in the compound file header).
    ''' </summary>
    ''' <param name="sectorChain">List of ids to sectors to read.</param>
    ''' <param name="streamLength">Length of stream to read. Note that generally the 
    ''' last sector id read will effectively consist of a byte/section length therefore 
    ''' a bit of padding.</param>
    Private Function GetStream(ByVal sectorChain As List(Of Integer), ByVal streamLength As Long) As Stream
        Dim substream As New MemoryStream()
        Dim loopIndex As Integer
        Dim bReader As BinaryReader = New BinaryReader(m_FileStream)
        Dim bytesInLastSector As Integer = CInt(SectorLength + GetStreamPosition(sectorChain.Count, m_SectorLength, streamLength))

        For loopIndex = 0 To sectorChain.Count - 1
            ' Don't read in anymore bytes than required - extremely important to consider long files 
            ' where it could read ~2GB's of data if not checked.
            Dim startBytePosition As Long = SectorIdToAbsoluteOffset(sectorChain(loopIndex))
            bReader.BaseStream.Seek(startBytePosition, SeekOrigin.Begin)

            Dim bytes() As Byte = Nothing

            ' The final loop
            If loopIndex = sectorChain.Count - 1 AndAlso bytesInLastSector <> 0 Then
                bytes = bReader.ReadBytes(bytesInLastSector)
            Else
                bytes = bReader.ReadBytes(m_SectorLength)
            End If
            substream.Write(bytes, 0, bytes.Length)
        Next

        Return substream
    End Function

    ''' <summary>
    ''' Returns a stream containing the whole sectors of the given chain.
    ''' </summary>
    ''' <param name="sectorChain">The sector chain to retrieve.</param>
    Private Function GetStream(ByVal sectorChain As List(Of Integer)) As Stream
        Dim substream As New MemoryStream(sectorChain.Count * m_SectorLength)

        Dim bReader As BinaryReader = New BinaryReader(m_FileStream)
        Dim loopIndex As Integer
        For loopIndex = 0 To sectorChain.Count - 1
            bReader.BaseStream.Seek(SectorIdToAbsoluteOffset(sectorChain(loopIndex)), SeekOrigin.Begin)
            ' Write from array directly to the stream; a last sector cut short by the end of the file is padded with zeros.
            Dim bytes() As Byte = bReader.ReadBytes(m_SectorLength)
            ReDim Preserve bytes(m_SectorLength - 1)
            substream.Write(bytes, 0, m_SectorLength)
        Next

        Return substream
    End Function

    ''' <summary>
    ''' Given an array of Ids representing the short sector locations after
    ''' having been converted, a stream is returned.
    ''' </summary>
    Private Function GetMiniStream(ByVal shortSectorChain As List(Of Integer), ByVal streamLength As Long) As Stream
        Dim substream As New MemoryStream()
        Dim reader As New BinaryReader(m_FileStream)
        Dim loopIndex As Integer

        ' The short sectors are located within the normal sectors of the root
        ' entry of the file. The chain of sectors of the root entry can 
        ' therefore be determined, then traversed to read in the short sectors
        ' from the stream.
        Dim bytesInLastSector As Integer = CInt(m_ShortSectorLength + GetStreamPosition(shortSectorChain.Count, m_ShortSectorLength, streamLength))
        Dim startSector As Integer
        Dim rootSectorIndex As Integer
        Dim shortSectorOffset As Integer
        Dim rootChain As List(Of Integer) = GetSectorChain(m_DirectoryEntries(0).SectorID, SectorChainKind.FAT)

        For loopIndex = 0 To shortSectorChain.Count - 1
            Dim shortSectorId As Integer = shortSectorChain(loopIndex)
            rootSectorIndex = shortSectorId \ m_shortSectorFac
            shortSectorOffset = (shortSectorId Mod m_shortSectorFac) * m_ShortSectorLength

            If rootSectorIndex < 0 OrElse rootSectorIndex >= rootChain.Count Then
                Throw New CFCorruptedFileException("The file is corrupted: a short sector lies outside the mini stream.")
            End If
            startSector = rootChain(rootSectorIndex)

            Dim streamPos As Long = SectorIdToAbsoluteOffset(startSector)
            reader.BaseStream.Seek(streamPos + shortSectorOffset, SeekOrigin.Begin)

            Dim bytes() As Byte = Nothing

            ' The final loop
            If loopIndex = shortSectorChain.Count - 1 AndAlso bytesInLastSector <> 0 Then
                bytes = reader.ReadBytes(bytesInLastSector)
            Else
                bytes = reader.ReadBytes(m_ShortSectorLength)
            End If
            substream.Write(bytes, 0, bytes.Length)
        Next

        Return substream
    End Function

#End Region

#Region "IDispose pattern"

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not m_disposed Then
                SyncLock m_syncObject
                    If disposing Then
                        ' Get rid of managed resources
                        m_FileStream.Dispose()
                        m_FileStream.Close()
                        m_FileStream = Nothing

                        ' Clear lists
                        If m_Fat IsNot Nothing Then
                            m_Fat.Clear()
                            m_Fat = Nothing
                        End If
                        If m_MiniFat IsNot Nothing Then
                            m_MiniFat.Clear()
                            m_MiniFat = Nothing
                        End If
                        If m_DirectoryEntries IsNot Nothing Then
                            m_DirectoryEntries.Clear()
                            m_DirectoryEntries = Nothing
                        End If
                    End If
                End SyncLock
            End If
        Finally
            m_disposed = True
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
End Namespace
