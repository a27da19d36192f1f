' Reads a segmented evidence image one file at a time. It checks each file's signature and then
' follows its chain of section headers, where each header gives the offset of the next one. On
' reaching a table-type section it closes the current segment and opens the next one, named from
' the base name and the segment number plus one. ReadSections succeeds only when it reaches an
' EvF-type section. Each failure leaves texts in errorMessage and errorDetails, which the caller
' reads through the two getters.
Imports System.IO
Imports DD.Sources

Friend NotInheritable Class EvfImageReader
    Implements IDisposable

    ''' <summary>
    ''' Path of the segment that is open at the moment; it changes as the loop moves on and is
    ''' quoted in error texts and exceptions.
    ''' </summary>
    Private currentPath As String = String.Empty
    Private errorMessage As String = String.Empty
    ''' <summary>
    ''' Set once by the constructor; ValidateHeader and the first segment of ReadSections both read
    ''' it.
    ''' </summary>
    Private sourcePath As String = String.Empty

    Private errorDetails As String = String.Empty
    Private disposed As Boolean

    Sub New(fileName As String)
        sourcePath = fileName
    End Sub

    Public Function GetErrorMessage() As String
        Return errorMessage
    End Function
    Public Function GetErrorDetails() As String
        Return errorDetails
    End Function

    Public Function ReadSections() As Boolean

        Dim reader As BinaryReader
        Dim section As EvfSection = Nothing

        Dim kind As ImageType
        currentPath = sourcePath

        Dim baseName As String = Path.GetFileNameWithoutExtension(currentPath)
        Dim folder As String = Path.GetDirectoryName(currentPath)
        Dim extension As String = Path.GetExtension(currentPath).ToLowerInvariant
        ' The temporary extension has two parts, of which GetExtension gives only the last.
        If currentPath.ToLowerInvariant.EndsWith(".evf.tmp") Then extension = ".evf.tmp"

        ' The kind decides how ExtensionHelper builds the names of later segments.
        Select Case extension
            Case ".001" : kind = ImageType.Ex01
            Case ".evf.tmp" : kind = ImageType.EvfTemp
            Case ".evf" : kind = ImageType.Evf
            Case Else
        End Select

        Dim segmentNumber As Integer
        Dim position As Int64 = 0
        Dim fileLength As Int64 = 0

        segmentNumber = 0
        position = 0
        fileLength = 0

        ' The reader is not in a Using block because it is swapped for a new one when a new
        ' segment opens, so each exit path below closes it by hand.
        reader = New BinaryReader(New FileStream(currentPath, FileMode.Open, FileAccess.Read, FileShare.Read))
        fileLength = reader.BaseStream.Length

        Dim sectionType As EvfSectionType = Nothing

        ' Each pass reads one section header, first moving to the offset named by the previous
        ' header.
        Do
            position = reader.BaseStream.Position
            ' Position 0 means a segment was just opened, so its file header comes first and
            ' supplies the segment number used to name the next file.
            If position = 0 Then
                Try : segmentNumber = ReadFileHeader(reader)
                Catch ex As Exception
                    reader.Close()
                    errorMessage = ex.Message
                    errorDetails = StatusResources.GetStatusText11
                    Return False
                End Try
            Else
                ' Skips the body of the previous section; after a header the stream is already at
                ' the next offset only when that section has no body.
                If position <> section.NextOffset Then
                    reader.BaseStream.Seek(section.NextOffset, SeekOrigin.Begin)
                End If
            End If
            Try
                section = ReadSectionHeader(reader)
            Catch ex As Streams.InvalidImageException
                reader.Close()
                errorMessage = ex.Message
                errorDetails = StatusResources.GetStatusText11
                Return False
            Catch ex As Exception
                reader.Close()
                errorMessage = ex.Message
                errorDetails = StatusResources.GetStatusText11
                Return False
            End Try
            ' The type is looked up from the lowercased, null-trimmed name that ReadSectionHeader
            ' stored.
            sectionType = Streams.EvfStream.GetEvfSectionType(section.Name)

            ' A table section ends this segment. For example, segment number 1 leads to the file
            ' built from 2 in the same folder.
            If sectionType = EvfSectionType.Table Then
                reader.Close()
                currentPath = Path.Combine(folder, baseName & ExtensionHelper.GetFileExtension(segmentNumber + 1, kind))
                Try
                    reader = New BinaryReader(New FileStream(currentPath, FileMode.Open, FileAccess.Read, FileShare.Read))
                    fileLength = reader.BaseStream.Length
                Catch ex As FileNotFoundException
                    errorMessage = ex.Message
                    errorDetails = StatusResources.GetStatusText8
                    Return False
                Catch ex As Exception
                    errorMessage = ex.Message
                    errorDetails = StatusResources.GetStatusText21
                    Return False
                End Try
                ' Zeroing the offset stops the loop test from ending on the old file's length, and
                ' the next pass then starts at position 0 of the new segment.
                section.NextOffset = 0
            End If
        Loop Until sectionType = EvfSectionType.EvF OrElse section.NextOffset >= fileLength
        reader.Dispose()

        ' A chain that stops on a hash section gets its own message. Any other non-EvF type means
        ' the chain ran out before an EvF section was found.
        If sectionType = EvfSectionType.Hash Then
            errorMessage = String.Format(StatusResources.GetStatusText13, currentPath)
            errorDetails = StatusResources.GetStatusText14
            Return False
        ElseIf sectionType <> EvfSectionType.EvF Then
            errorMessage = String.Format(StatusResources.GetStatusText10, currentPath)
            errorDetails = StatusResources.GetStatusText11
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Checks only the first file: the path is non-empty, the file exists, its length is not zero,
    ''' and its first 8 bytes match one of two accepted signatures. A file shorter than 8 bytes
    ''' makes ReadInt64 throw, and the catch reports that exception.
    ''' </summary>
    Public Function ValidateHeader() As Boolean

        If String.IsNullOrEmpty(sourcePath) Then
            errorMessage = String.Format(StatusResources.GetStatusText16, sourcePath)
            errorDetails = StatusResources.GetStatusText17
            Return False
        ElseIf File.Exists(sourcePath) = False Then
            errorMessage = String.Format(StatusResources.GetStatusText4, sourcePath)
            errorDetails = StatusResources.GetStatusText5
            Return False
        End If

        Try
            Using reader As New BinaryReader(New FileStream(sourcePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                If reader.BaseStream.Length = 0 Then
                    errorMessage = StatusResources.GetStatusText18
                    errorDetails = StatusResources.GetStatusText19
                    Return False
                End If

                Dim signature As Int64 = reader.ReadInt64

                ' The empty Then branch accepts the file; any other value falls to the Else branch
                ' and is rejected.
                If signature = 71787170167674437 OrElse signature = 71787170167674444 Then
                Else
                    errorMessage = String.Format(StatusResources.GetStatusText10, sourcePath)
                    errorDetails = StatusResources.GetStatusText11
                    Return False
                End If
            End Using
        Catch ex As Exception
            errorMessage = ex.Message
            errorDetails = StatusResources.GetStatusText21
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' A header is 16 name bytes, an 8-byte next offset, an 8-byte length and 44 skipped bytes, so
    ''' 76 bytes in all. A length of 76 (a bare header) or 0 is allowed only for the two names
    ''' compared below.
    ''' </summary>
    Private Function ReadSectionHeader(reader As BinaryReader) As EvfSection
        Dim section As New EvfSection
        Dim name As String = New String(reader.ReadChars(16))

        If String.IsNullOrEmpty(name) = False Then
            section.Name = name.TrimEnd(Convert.ToChar(0)).ToLowerInvariant
        End If

        section.NextOffset = reader.ReadInt64
        section.Length = reader.ReadInt64
        If section.Length = 76 OrElse section.Length = 0 Then
            If section.Name <> StringDecoder.Decode(1691303005) AndAlso section.Name <> StringDecoder.Decode(1691303018) Then
                Throw New Streams.InvalidImageException(currentPath)
            End If
        End If

        ' A header with no name or a zero next offset cannot be followed, so it is treated as an
        ' invalid image.
        If String.IsNullOrEmpty(section.Name) OrElse section.NextOffset = 0 Then
            Throw New Streams.InvalidImageException(currentPath)
        End If

        reader.BaseStream.Seek(44, SeekOrigin.Current)

        Return section
    End Function
    ''' <summary>
    ''' Reads the 8-byte signature, one skipped byte, the 2-byte segment number and 2 more skipped
    ''' bytes, which leaves the stream at byte 13, where the first section header starts. A
    ''' signature mismatch throws a plain Exception, which ReadSections catches.
    ''' </summary>
    Private Function ReadFileHeader(reader As BinaryReader) As UShort
        Dim signature As Int64 = reader.ReadInt64

        If signature = 71787170167674437 OrElse signature = 71787170167674444 Then
        Else
            Throw New Exception(String.Format(StatusResources.GetStatusText10, currentPath))
        End If

        reader.ReadByte()
        Dim segment As UShort = reader.ReadUInt16
        reader.ReadUInt16()

        Return segment
    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' ReleaseResources only sets the disposed flag; streams are opened and closed inside
    ''' ReadSections and ValidateHeader rather than kept in fields.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ReleaseResources(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Sub ReleaseResources(disposing As Boolean)
        disposed = True
    End Sub
#End Region

End Class
