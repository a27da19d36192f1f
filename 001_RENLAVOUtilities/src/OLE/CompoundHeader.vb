Imports System.IO

Namespace OLE
''' <summary>
''' The 512-byte header at the start of a compound file ([MS-CFB] 2.2).
''' </summary>
Friend Class CompoundHeader

    ''' <summary>The 8-byte signature every compound file starts with.</summary>
    Private Shared ReadOnly Signature As Byte() = {&HD0, &HCF, &H11, &HE0, &HA1, &HB1, &H1A, &HE1}

    ''' <summary>Number of FAT sector ids held in the header itself.</summary>
    Private Const HeaderDifatCount As Integer = 109

    Public Property CLSID As Byte()
    Public Property MinorVersion As UShort
    Public Property MajorVersion As UShort
    ''' <summary>Byte order mark: 0xFFFE (-2) marks little-endian.</summary>
    Public Property IsUnicode As Short
    ''' <summary>Sector size as a power of two: 9 (512 bytes) or 12 (4096 bytes).</summary>
    Public Property SectorLengthPower As Short
    ''' <summary>Mini sector size as a power of two: 6 (64 bytes).</summary>
    Public Property ShortSectorLengthPower As Short
    Public Property DirectorySectorCount As Integer
    Public Property FatSectorCount As Integer
    Public Property DirectorySectorID As Integer
    ''' <summary>The transaction signature number.</summary>
    Public Property RevisionNumber As Integer
    ''' <summary>Streams shorter than this live in the mini stream (4096).</summary>
    Public Property MiniStreamCutOff As Integer
    Public Property MiniFatSectorID As Integer
    ''' <summary>First DIFAT sector, or -2 (ENDOFCHAIN) when there is none.</summary>
    Public Property MasterFatSectorID As Integer
    ''' <summary>Number of DIFAT sectors.</summary>
    Public Property MasterFatSectorCount As Integer
    ''' <summary>The first 109 FAT sector ids.</summary>
    Public Property FatSectorID1stLocation As Integer()

    ''' <summary>
    ''' Reads the header from the current position of the stream; a header that is short, lacks the
    ''' signature or gives sector sizes the format does not define is refused.
    ''' </summary>
    Public Sub Read(ByVal stream As Stream)
        Dim start As Long = stream.Position
        Dim br As New BinaryReader(stream)
        Dim sig As Byte() = br.ReadBytes(8)
        If sig.Length < 8 OrElse stream.Length - start < 512 Then
            Throw New CFCorruptedFileException("The file is corrupted: the header is shorter than 512 bytes.")
        End If
        For i As Integer = 0 To 7
            If sig(i) <> Signature(i) Then Throw New CFException("The file is not a compound file: the header signature is wrong.")
        Next

        CLSID = br.ReadBytes(16)
        MinorVersion = br.ReadUInt16()
        MajorVersion = br.ReadUInt16()
        IsUnicode = br.ReadInt16()
        SectorLengthPower = br.ReadInt16()
        ShortSectorLengthPower = br.ReadInt16()
        br.ReadBytes(6) ' Reserved
        DirectorySectorCount = br.ReadInt32()
        FatSectorCount = br.ReadInt32()
        DirectorySectorID = br.ReadInt32()
        RevisionNumber = br.ReadInt32()
        MiniStreamCutOff = br.ReadInt32()
        MiniFatSectorID = br.ReadInt32()
        br.ReadInt32() ' Number of mini FAT sectors; the mini FAT chain is followed instead.
        MasterFatSectorID = br.ReadInt32()
        MasterFatSectorCount = br.ReadInt32()
        FatSectorID1stLocation = New Integer(HeaderDifatCount - 1) {}
        For i As Integer = 0 To HeaderDifatCount - 1
            FatSectorID1stLocation(i) = br.ReadInt32()
        Next

        If (SectorLengthPower <> 9 AndAlso SectorLengthPower <> 12) OrElse ShortSectorLengthPower <> 6 Then
            Throw New CFCorruptedFileException("The file is corrupted: the header gives a sector size the format does not define.")
        End If
        ' Each FAT sector takes a whole sector of the file, so more than the file holds is corrupt.
        If FatSectorCount < 0 OrElse CLng(FatSectorCount) << SectorLengthPower > stream.Length - start Then
            Throw New CFCorruptedFileException("The file is corrupted: the header gives more FAT sectors than the file holds.")
        End If
    End Sub
End Class
End Namespace
