' Parses one binary path-component item into its short name, DOS-format modification time, file
' attributes and, when present, a long-name block with its own name and timestamps. ReadFrom fills
' the fields in one pass over the byte array. The properties only report what it stored, and they
' hold empty names and default dates until it runs. The long-name block is handed to
' LongFileNameData, which gets the same reader and the block offset taken from the item's last two
' bytes.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
Public Class ItemPathComponent
    Private ReadOnly rf As ItemRootFolder
    Private ra_accessed As DateTime
    Private ra_fileAttributes As FileAttributes
    Private ra_created As DateTime
    Private ra_lastModified As DateTime
    Private long_name As String = String.Empty
    Private short_name As String = String.Empty
    ''' <summary>
    ''' Raw byte read from position 1. It is kept only internally, separate from the 16-bit
    ''' Attributes value.
    ''' </summary>
    Private ra_attributes As Byte


    Public Sub New(rootFolder As ItemRootFolder)
        rf = rootFolder
    End Sub

    Public ReadOnly Property Accessed As DateTime
        Get
            Return ra_accessed
        End Get
    End Property

    Public ReadOnly Property Attributes As FileAttributes
        Get
            Return ra_fileAttributes
        End Get
    End Property

    Public ReadOnly Property Created As DateTime
        Get
            Return ra_created
        End Get
    End Property

    Public ReadOnly Property LastModified As DateTime
        Get
            Return ra_lastModified
        End Get
    End Property

    Public ReadOnly Property LongName As String
        Get
            Return long_name
        End Get
    End Property

    Public ReadOnly Property ShortName As String
        Get
            Return short_name
        End Get
    End Property

    Public Sub ReadFrom(data As Byte())
        ' Only an ArgumentOutOfRangeException is swallowed, which keeps whatever fields were set
        ' before it. Every other exception reaches the caller.
        Try
            Using reader As BinaryReader = New BinaryReader(data.ToMemoryStream())
                ' Byte 0 is not read. From position 1 come one attribute byte, four skipped bytes,
                ' a 32-bit DOS date and time, a 16-bit attribute set, then the UTF-8 (code page
                ' 65001) short name up to its terminator.
                reader.BaseStream.Seek(1, SeekOrigin.Begin)
                ra_attributes = reader.ReadByte()
                reader.Skip(4)
                ra_lastModified = DateConverter.FromWinDos(reader.ReadUInt32())
                ra_fileAttributes = CType(reader.ReadInt16(), FileAttributes)
                short_name = reader.ReadNullTerminatedAnsiString(65001)

                ' The last two bytes give the offset of the long-name block; zero or negative
                ' means there is none, so LongName, Accessed and Created keep their defaults, as
                ' they do when the block fails to read.
                reader.BaseStream.Seek(-2, SeekOrigin.[End])
                Dim longNameOffset As Integer = reader.ReadInt16()
                If longNameOffset <= 0 Then
                    Exit Sub
                End If
                Dim nameData = New LongFileNameData(longNameOffset)
                If Not nameData.TryRead(reader) Then Exit Sub
                long_name = nameData.Name
                ra_accessed = nameData.Accessed
                ra_created = nameData.Created
            End Using
        Catch ex As ArgumentOutOfRangeException
            ' ignore
        Catch
            Throw
        End Try
    End Sub

    Private Function GetPadding(padAfter As Long, alignOffset As Integer) As Long
        Return padAfter + (CType(alignOffset, Long) - padAfter Mod CType(alignOffset, Long)) Mod CType(alignOffset, Long)
    End Function

End Class
End Namespace
