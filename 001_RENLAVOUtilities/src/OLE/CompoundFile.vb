Imports System.IO
Imports System.Text
Imports RENLAVO.Utilities.Extensions

Namespace OLE
Partial Public Class CompoundFile
    Implements IDisposable
    ''' <summary>
    ''' A compound file header.
    ''' </summary>
    Private m_Header As CompoundHeader

    ''' <summary>
    ''' A list of all the directory entries.
    ''' </summary>
    ''' <remarks>
    ''' Root Entry ID is always zero.
    ''' </remarks>
    Private m_DirectoryEntries As New List(Of DirectoryEntry)

    ''' <summary>
    ''' The compound file name.
    ''' </summary>
    Private m_FullPath As String = String.Empty

    ''' <summary>
    ''' Filestream for the file
    ''' </summary>
    Private m_FileStream As System.IO.Stream

    ''' <summary>
    ''' The length of the file, used to check if length of streams is too large
    ''' to be read completely.
    ''' </summary>
    Private m_FileLength As Long

    ''' <summary>
    ''' Bytes per sector.
    ''' </summary>
    Private m_SectorLength As Integer

    ''' <summary>
    ''' Bytes per short sector.
    ''' </summary>
    Private m_ShortSectorLength As Integer

    ''' <summary>
    ''' Number of int id references per sector.
    ''' </summary>
    Private m_sectorIDsPerSector As Integer

    ''' <summary>
    ''' The maximum addressable sector, determined by the size of the file;
    ''' easier to cache rather than repeatedly calculate.
    ''' </summary>
    Private m_maxAddressableSector As Integer

    ''' <summary>
    ''' The number of short sectors in each normal sector.
    ''' </summary>
    Private m_shortSectorFac As Integer

    ''' <summary>
    ''' The file allocation table: for each sector, the id of the next sector in its chain.
    ''' </summary>
    Private m_Fat As List(Of Integer)

    ''' <summary>
    ''' Mini Fat (small block depot).
    ''' </summary>
    Private m_MiniFat As List(Of Integer)

    ''' <summary>
    ''' Base byte displacement for the stream within it's container. Generally zero, except 
    ''' when we read a stream embedded in a wider one. We keep track of this so that we can 
    ''' always record the position in the proper stream, without having to deduce it.
    ''' </summary>
    Private m_streamOffset As Long

    ''' <summary>
    ''' Ensure Dispose() can be called successfully multiple times.
    ''' </summary>
    Private m_disposed As Boolean

    ''' <summary>
    ''' Synchronisation object
    ''' </summary>
    Private ReadOnly m_syncObject As New Object()


#Region "Properties"
    ''' <summary>
    ''' Gets DebugData.
    ''' </summary>
    Public ReadOnly Property DebugData() As String
        Get
            Dim s As New StringBuilder()
            s.AppendFormat("File Data: {0}", Now.Year).AppendLine().AppendLine().AppendLine()

            s.AppendFormat("Compound file path..............: {0}", m_FullPath).AppendLine()

            s.Append(New String("-"c, 165)).AppendLine()

            s.Append("CLSID.............................".PadRight(34)).Append(BitConverter.ToString(m_Header.CLSID)).AppendLine()
            s.Append("Version...........................".PadRight(34)).Append("v"c).Append(m_Header.MajorVersion.ToString()).Append("."c).Append(m_Header.MinorVersion.ToString()).AppendLine()
            s.Append("Revision..........................".PadRight(34)).Append(String.Concat("0x", m_Header.RevisionNumber.ToString("X"), "")).AppendLine()
            If m_Header.IsUnicode = -2 Then
                s.Append("Encoding..........................".PadRight(34)).Append(String.Empty).Append(String.Format(" (0x{0:X4})", m_Header.IsUnicode)).Append(" ASCII.").AppendLine()
            Else
                s.Append("Encoding..........................".PadRight(34)).Append(String.Empty).Append(String.Format(" (0x{0:X4})", m_Header.IsUnicode)).Append(" Unicode.").AppendLine()
            End If

            s.Append("Sector length.....................".PadRight(34)).Append(m_Header.SectorLengthPower).Append(String.Concat(" = ", CStr(m_SectorLength), " bytes.")).AppendLine()
            s.Append("Short sector length...............".PadRight(34)).Append(m_Header.ShortSectorLengthPower).Append(String.Concat(" = ", CStr(m_ShortSectorLength), " bytes.")).AppendLine()
            s.Append("Translation count.................".PadRight(34)).Append(m_Header.MiniStreamCutOff).AppendLine()

            s.Append("First FAT sector ID...............".PadRight(34)).Append(String.Empty).Append(String.Format("0x{0:X8}", m_Header.FatSectorID1stLocation(0))).Append(String.Concat(" = ", CStr(m_Header.FatSectorID1stLocation(0)))).Append(String.Concat(" (0x", SectorIdToAbsoluteOffset(m_Header.FatSectorID1stLocation(0)).ToString("X"), "h).")).AppendLine()
            s.Append("Actual sector count (from file)...".PadRight(34)).Append(m_Header.FatSectorCount).AppendLine()

            If m_Header.MasterFatSectorID = -2 Then
                s.Append("Master FAT sector ID..............".PadRight(34)).Append(String.Empty).Append(String.Format("0x{0:X8}", m_Header.MasterFatSectorID)).Append(" (no associated sectors).").AppendLine()
            Else
                s.Append("Master FAT sector ID..............".PadRight(34)).Append(String.Empty).Append(String.Format("0x{0:X8}", m_Header.MasterFatSectorID)).Append(String.Concat(" = ", CStr(m_Header.MasterFatSectorID))).Append(String.Concat(" (0x", SectorIdToAbsoluteOffset(m_Header.MasterFatSectorID).ToString("X"), "h).")).AppendLine()
            End If

            s.Append("Master FAT sector count...........".PadRight(34)).Append(m_Header.MasterFatSectorCount).AppendLine()

            If m_Header.MiniFatSectorID = -2 Then
                s.Append("Mini FAT sector ID................".PadRight(34)).Append(String.Empty).Append(String.Format("0x{0:X8}", m_Header.MiniFatSectorID)).Append(" (no associated sectors).").AppendLine()
            Else
                s.Append("Mini FAT sector ID................".PadRight(34)).Append(String.Empty).Append(String.Format("0x{0:X8}", m_Header.MiniFatSectorID)).Append(String.Concat(" = ", CStr(m_Header.MiniFatSectorID))).Append(String.Concat(" (0x", SectorIdToAbsoluteOffset(m_Header.MiniFatSectorID).ToString("X"), "h).")).AppendLine()
            End If

            s.Append("Directory sector ID...............".PadRight(34)).Append(String.Empty).Append(String.Format("0x{0:X8}", m_Header.DirectorySectorID)).Append(String.Concat(" = ", CStr(m_Header.DirectorySectorID))).Append(String.Concat(" (0x", SectorIdToAbsoluteOffset(m_Header.DirectorySectorID).ToString("X"), "h).")).AppendLine()
            s.Append("Directory sector count............".PadRight(34)).Append(m_Header.DirectorySectorCount).AppendLine()

            s.Append("Bytes in file.....................".PadRight(34)).Append(m_FileStream.Length.ToString("#,##0")).Append(" (").Append(m_FileStream.Length.ToFormattedString()).Append(")"c).AppendLine()
            s.Append("Max addressable sector count......".PadRight(34)).Append(m_maxAddressableSector).AppendLine().AppendLine().AppendLine()

            ' Output Directory entries
            s.Append("ID".PadRight(5))
            s.Append("Name".PadRight(38))
            s.Append("Date created".PadRight(28))
            s.Append("Date modified".PadRight(28))
            s.Append("Type".PadRight(11))
            s.Append("Color flag".PadRight(7))
            s.Append("Left SID".PadLeft(8))
            s.Append("Right SID".PadLeft(8))
            s.Append("Child SID".PadLeft(8))
            s.Append("Sector count".PadLeft(13))
            s.Append("Stream length".PadLeft(11)).AppendLine()
            s.Append(New String("-"c, 165)).AppendLine()

            Dim currDirEntry As DirectoryEntry
            Dim i As Integer

            For i = 0 To m_DirectoryEntries.Count - 1
                currDirEntry = m_DirectoryEntries(i)

                s.Append(i.ToString().PadRight(5))

                ' Replace the illegal character for output.
                Dim copiedName As String = currDirEntry.Name
                copiedName = copiedName.Replace(CStr(Convert.ToChar(1)), "?")
                copiedName = copiedName.Replace(CStr(Convert.ToChar(5)), "#")

                s.Append(copiedName.PadRight(38))
                s.Append(currDirEntry.DateCreated.ToString("yyyy-MM-dd HH:mm:ss").PadRight(28))
                s.Append(currDirEntry.DateModified.ToString("yyyy-MM-dd HH:mm:ss").PadRight(28))
                s.Append(currDirEntry.Type.ToString().PadRight(11))
                s.Append(currDirEntry.ColorFlag.ToString().PadRight(7))
                If currDirEntry.LeftSiblingID <> -1 Then
                    s.Append(currDirEntry.LeftSiblingID.ToString().PadLeft(8))
                Else
                    s.Append(String.Empty.PadLeft(8))
                End If
                If currDirEntry.RightSiblingID <> -1 Then
                    s.Append(currDirEntry.RightSiblingID.ToString().PadLeft(8))
                Else
                    s.Append(String.Empty.PadLeft(8))
                End If
                If currDirEntry.ChildID <> -1 Then
                    s.Append(currDirEntry.ChildID.ToString().PadLeft(8))
                Else
                    s.Append(String.Empty.PadLeft(8))
                End If
                s.Append(currDirEntry.SectorID.ToString().PadLeft(13))
                s.Append(currDirEntry.StreamLength.ToString().PadLeft(11)).AppendLine()
            Next

            Return s.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Gets a list of directory entries.
    ''' </summary>
    Public ReadOnly Property DirectoryEntries() As List(Of DirectoryEntry)
        Get
            Return m_DirectoryEntries
        End Get
    End Property

    ''' <summary>
    ''' Gets the file path, which includes file name, full path and extension.
    ''' Used to retrieve the name of the compound file.
    ''' </summary>
    Public ReadOnly Property FilePath() As String
        Get
            Return m_FullPath
        End Get
    End Property

    ''' <summary>
    ''' Length of each sector - value from file header retrieved and bit shifted.
    ''' </summary>
    Public ReadOnly Property SectorLength() As Integer
        Get
            Return m_SectorLength
        End Get
    End Property

    ''' <summary>
    ''' Maximum addressable sector within the file. 
    ''' </summary>
    Public ReadOnly Property MaxAddressableSectorCount() As Integer
        Get
            Return m_maxAddressableSector
        End Get
    End Property

    ''' <summary>
    ''' Gets the length in bytes of the section of the file after the header in the physical file.
    ''' </summary>
    Public ReadOnly Property PhysicalLength() As Long
        Get
            Return CLng(m_maxAddressableSector) * m_SectorLength
        End Get
    End Property

    ''' <summary>
    ''' Gets the offset of the stream within it's container - zero for a simple file, but 
    ''' can be a non-zero value when slicing a stream out of a larger stream.
    ''' </summary>
    Public ReadOnly Property StreamOffset() As Long
        Get
            Return m_streamOffset
        End Get
    End Property


#End Region

    ''' <summary>
    ''' Returns a stream containing all the bytes within the stream specified.
    ''' </summary>
    ''' <param name="streamName">Path to stream to retrieve.</param>
    ''' <returns>A stream object containing the bytes</returns>
    Public Function GetStream(ByVal streamName As String) As Stream
        If Not ContainsStream(streamName) Then
            Return Nothing
        End If

        ' Get the directory entry
        Dim currDirEntry As DirectoryEntry
        For Each currDirEntry In m_DirectoryEntries
            If currDirEntry.Name = streamName Then
                Return GetStream(currDirEntry)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Get a stream based on a directory entry.
    ''' </summary>
    Public Function GetStream(ByVal entry As DirectoryEntry) As Stream
        Dim chain As List(Of Integer)
        Dim result As Stream = Nothing

        ' If the stream length is not greater than minimum standard stream length then retrieve it from
        ' the ministream store
        If entry.StreamLength < m_Header.MiniStreamCutOff Then
            chain = GetSectorChain(entry.SectorID, SectorChainKind.MINI)
            result = GetMiniStream(chain, entry.StreamLength)
        Else
            ' Otherwise use the standard FAT
            chain = GetSectorChain(entry.SectorID, SectorChainKind.FAT)
            result = GetStream(chain, entry.StreamLength)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Return whether the stream named exists or not.
    ''' </summary>
    Public Function ContainsStream(ByVal streamName As String) As Boolean
        Dim currDirEntry As DirectoryEntry

        For Each currDirEntry In DirectoryEntries
            If streamName = currDirEntry.Name Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Return true if the named PropertySet exists.
    ''' </summary>
    Public Function ContainsPropertySet(ByVal name As String) As Boolean
        For Each entry As DirectoryEntry In DirectoryEntries
            If String.Equals(entry.Name, CStr(Convert.ToChar(5)) & name) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the absolute stream offset to the sector ID.
    ''' </summary>
    Public Function SectorIdToAbsoluteOffset(ByVal sectorID As Integer) As Long
        Return CLng(sectorID + 1) * m_SectorLength + m_streamOffset
    End Function

End Class
End Namespace
