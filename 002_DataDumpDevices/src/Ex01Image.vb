' Verifies that an Ex01 or L01 image file, and the chain of segment files that follows it, can be
' read through to a closing record. ValidateSource looks only at the chosen file: it must be
' named, exist, be non-empty and begin with one of two 8-byte signatures. ReadImage starts at the
' 64-byte record at the end of each segment, follows the Next offsets, and opens the following
' segment file whenever a segment ends with a Next tag. Either method returns False after storing
' a message and a suggestion, which GetErrorMessage and GetErrorResolution hand back to the
' caller.
Imports System.IO
Imports DD.Sources
Imports DD.Sources.Streams

''' -----------------------------------------------------------------------------------------------------------------
''' <summary>
'''   Checks that a file is a readable Ex01 / L01 image and that all of its segments are present.
''' </summary>
''' -----------------------------------------------------------------------------------------------------------------
Friend NotInheritable Class Ex01Image
   Implements IDisposable

   ''' <summary>
   ''' Starts as the user's file and moves on to each following segment, so error texts name the
   ''' file where reading stopped.
   ''' </summary>
   Private asCurrentFile As String = String.Empty                          ' segment file currently being read
   Private asLastMessage As String = String.Empty                          ' LastError retaining value
   Private ReadOnly asUserArgument As String = String.Empty                ' selection / user-supplied string
   Private asActionSuggestion As String = String.Empty                     ' solution / suggestion on how to fix error
   Private disposed As Boolean                                             ' Flag: Has Dispose already been called? 

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Constructor.
   ''' </summary>
   ''' <param name="filename">Name of the image file to check.</param>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Public Sub New(ByVal filename As String)

      ' Never changed after this, so ReadImage restarts from this path on every call, and
      ' ValidateSource checks only this file, not later segments.
      Me.asUserArgument = filename

   End Sub

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Retrieves the last error message produced by ReadImage or ValidateSource.
   '''   This function should be called whenever one of them returns False.
   ''' </summary>
   ''' <returns>String</returns>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Public Function GetErrorMessage() As String

      ' Holds whatever the most recent failing call stored; successful calls leave earlier text in
      ' place, so it is only meaningful right after a False result.
      Return Me.asLastMessage

   End Function

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Retrieves the latest suggestion or user hint for a problem that stopped the file
   '''   detection process.
   ''' </summary>
   ''' <returns>String</returns>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Public Function GetErrorResolution() As String

      ' Every failure branch sets this together with the message, so the two always describe the
      ' same problem.
      Return Me.asActionSuggestion

   End Function

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Walks the linked records of all segment files of the image and checks that the set is complete.
   ''' </summary>
   ''' <returns>Boolean</returns>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Public Function ReadImage() As Boolean
      ' Declared outside the loop so the record read in one pass still supplies its Next offset to
      ' the seek at the start of the next pass.
      Dim rec As Ex01Stream.LinkRecord
      Me.asCurrentFile = Me.asUserArgument
      Dim name As String = Path.GetFileNameWithoutExtension(Me.asCurrentFile)
      Dim dir As String = Path.GetDirectoryName(Me.asCurrentFile)
      Dim filetype As ImageType

      ' The extension decides the image type used to build the names of later segments; it is
      ' lowered first so the match ignores case.
      Dim extension As String = Path.GetExtension(Me.asCurrentFile).ToLowerInvariant()
      Select Case extension
         Case StringDecoder.Decode(1691303015)
            filetype = ImageType.Ex01
         Case StringDecoder.Decode(1691303027)
            filetype = ImageType.L01
      End Select

      ' A lastLoc of zero means a freshly opened segment whose header has not been read yet;
      ' otherwise it is the offset where the last record began.
      Dim lastSeg As UInteger = 0
      Dim lastLoc As Long = 0
      ' firstTag holds the tag of the first record read in the current segment and is reset to -1
      ' after each header read; it decides whether to move on, stop or fail.
      Dim firstTag As Integer = -1
      Dim reader As BinaryReader = New BinaryReader(New FileStream(Me.asCurrentFile, FileMode.Open, FileAccess.Read, FileShare.Read))
      Do
         If lastLoc = 0L Then
            Try
               lastSeg = GetLastSegment(reader)
               ' Each record is 64 bytes, so this places the reader on the record that ends the
               ' segment file.
               reader.BaseStream.Seek(-64, SeekOrigin.[End])
               firstTag = -1
            Catch ex As Exception
               reader.Close()
               Me.asLastMessage = ex.Message
               Me.asActionSuggestion = StatusResources.GetStatusText11()
               Return False
            End Try
         ElseIf lastLoc <> rec.Next Then
            ' Jumps to the absolute offset given by the previous record's Next field whenever it
            ' differs from where that record began.
            reader.BaseStream.Seek(CLng(rec.Next), SeekOrigin.Begin)
         End If

         lastLoc = reader.BaseStream.Position
         Try
            rec = ReadRecord(reader)
         Catch ex As InvalidImageException
            reader.Close()
            Me.asLastMessage = ex.Message
            Me.asActionSuggestion = StatusResources.GetStatusText11()
            Return False
         Catch ex As Exception
            reader.Close()
            Me.asLastMessage = ex.Message
            Me.asActionSuggestion = StatusResources.GetStatusText11()
            Return False
         End Try

         If firstTag = -1 Then
            firstTag = CInt(rec.Tag)
            ' Only these three tags may end a segment file; any other tag means the file is not an
            ' image of this kind.
            If firstTag <> Ex01Stream.LinkTag.Next AndAlso firstTag <> Ex01Stream.LinkTag.IncrementData AndAlso firstTag <> Ex01Stream.LinkTag.Done Then
               reader.Close()
               Me.asLastMessage = String.Format(StatusResources.GetStatusText9(), Me.asCurrentFile)
               Me.asActionSuggestion = StatusResources.GetStatusText11()
               Return False
            End If
         End If

         ' An all-zero record links nowhere, so the walk steps back one record: a blank record
         ' read at offset 1000 sets Next to 936, and the next pass seeks there.
         If rec.Tag = 0 AndAlso rec.RecordSize = 0 AndAlso rec.DataSize = 0 AndAlso lastLoc >= &H40 Then
            rec.Next = CULng(lastLoc - &H40)
         ElseIf Not [Enum].IsDefined(GetType(Ex01Stream.LinkTag), CInt(rec.Tag)) Then
            reader.Close()
            Me.asLastMessage = String.Format(StatusResources.GetStatusText9(), Me.asCurrentFile)
            Me.asActionSuggestion = StatusResources.GetStatusText11()
            Return False
         End If

         ' A segment that ends with a Next tag and has no further offset continues in another
         ' file: with a header segment number of 1, the file named from number 2, with the same
         ' base name and directory, is opened.
         If rec.Next = 0UL AndAlso firstTag = Ex01Stream.LinkTag.Next Then
            reader.Close()
            ' Resetting lastLoc makes the next pass read the new file's header and then its final
            ' record.
            lastLoc = 0L
            Me.asCurrentFile = Path.Combine(dir, name & ExtensionHelper.GetFileExtension(CInt(lastSeg) + 1, filetype))
            Try
               reader = New BinaryReader(New FileStream(Me.asCurrentFile, FileMode.Open, FileAccess.Read, FileShare.Read))
            Catch ex As FileNotFoundException
               Me.asLastMessage = ex.Message
               Me.asActionSuggestion = StatusResources.GetStatusText8()
               Return False
            Catch ex As Exception
               Me.asLastMessage = ex.Message
               Me.asActionSuggestion = StatusResources.GetStatusText20()
               Return False
            End Try
         End If
      Loop While rec.Next <> 0UL OrElse (firstTag <> Ex01Stream.LinkTag.Done AndAlso lastLoc = 0L)

      ' The loop ends only when the current record has no Next offset and either the segment ended
      ' with Done or a record has already been read from it, so a segment switch (lastLoc reset to
      ' zero) keeps it going.
      reader.Dispose()
      ' An image ending in an IncrementData tag gets its own message and suggestion; only a chain
      ' ending in Done counts as complete.
      If firstTag = Ex01Stream.LinkTag.IncrementData Then
         Me.asLastMessage = String.Format(StatusResources.GetStatusText12(), Me.asCurrentFile)
         Me.asActionSuggestion = StatusResources.GetStatusText14()
         Return False
      ElseIf firstTag <> Ex01Stream.LinkTag.Done Then
         Me.asLastMessage = String.Format(StatusResources.GetStatusText9(), Me.asCurrentFile)
         Me.asActionSuggestion = StatusResources.GetStatusText11()
         Return False
      Else
         Return True
      End If

   End Function

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Checks that the selected file is given, exists, is not empty and starts with a known signature.
   ''' </summary>
   ''' <returns>Boolean</returns>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Public Function ValidateSource() As Boolean
      ' Checks run in order: name, existence, length, then signature, and each failure returns at
      ' once with its own message pair.
      If String.IsNullOrEmpty(Me.asUserArgument) Then
         Me.asLastMessage = String.Format(StatusResources.GetStatusText16(), Me.asUserArgument)
         Me.asActionSuggestion = StatusResources.GetStatusText17()
         Return False
      ElseIf Not File.Exists(Me.asUserArgument) Then
         Me.asLastMessage = String.Format(StatusResources.GetStatusText4(), Me.asUserArgument)
         Me.asActionSuggestion = StatusResources.GetStatusText5()
         Return False
      Else
         Try
            Using reader As BinaryReader = New BinaryReader(New FileStream(Me.asUserArgument, FileMode.Open, FileAccess.Read, FileShare.Read))
               If reader.BaseStream.Length = 0L Then
                  Me.asLastMessage = StatusResources.GetStatusText18()
                  Me.asActionSuggestion = StatusResources.GetStatusText19()
                  Return False
               End If
               ' A file shorter than eight bytes makes ReadInt64 throw, which the outer Catch
               ' turns into a failure.
               Dim signature As Long = reader.ReadInt64()
               ' Accepts the same two signatures that GetLastSegment checks when ReadImage opens
               ' each segment.
               If signature <> 36321323789997637L AndAlso signature <> 36321323789993292L Then
                  Me.asLastMessage = String.Format(StatusResources.GetStatusText9(), Me.asUserArgument)
                  Me.asActionSuggestion = StatusResources.GetStatusText11()
                  Return False
               End If
            End Using
         Catch ex As Exception
            Me.asLastMessage = ex.Message
            Me.asActionSuggestion = StatusResources.GetStatusText20()
            Return False
         End Try
         Return True
      End If
   End Function

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''   Reads one link record at the current position of the reader.
   ''' </summary>
   ''' <param name="reader">BinaryReader to read from.</param>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Private Function ReadRecord(ByVal reader As BinaryReader) As Ex01Stream.LinkRecord
      Dim rec As Ex01Stream.LinkRecord
      ' Fields are read in a fixed order, 64 bytes in all (4+4+8+8+4+4+16+12+4), which is why
      ' ReadImage can seek 64 bytes back from the end or step back 64 bytes from a record's start.
      rec.Tag = reader.ReadUInt32()
      rec.Flags = reader.ReadUInt32()

      ' A record with flag bit 0x2 set stops the walk; this plain Exception lands in ReadImage's
      ' general handler.
      If (rec.Flags And &H2UL) <> 0UL Then
         Throw New Exception(String.Format(StatusResources.GetStatusText7(), Me.asCurrentFile))
      End If

      rec.[Next] = reader.ReadUInt64()
      rec.DataSize = reader.ReadUInt64()
      rec.RecordSize = reader.ReadUInt32()
      rec.PadSize = reader.ReadUInt32()

      rec.MD5Hash = New Byte(15) {}
      For i As Integer = 0 To 15
         rec.MD5Hash(i) = reader.ReadByte()
      Next

      rec.ReservedNull = New UInteger(2) {}
      For i As Integer = 0 To 2
         rec.ReservedNull(i) = reader.ReadUInt32()
      Next

      rec.Adler32 = reader.ReadUInt32()
      Return rec
   End Function

   ''' -----------------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   '''    Get the last segment number
   ''' </summary>
   ''' <param name="reader">BinaryReader used to read the file content and get the last section number.</param>
   ''' <returns>UInteger.</returns>
   ''' -----------------------------------------------------------------------------------------------------------------------------
   Private Function GetLastSegment(ByVal reader As BinaryReader) As UInteger
      ' Reads from the current position, so the caller must pass a reader placed at the start of a
      ' segment file.
      Dim signature As Long = reader.ReadInt64()
      If signature <> 36321323789997637L Then
         If signature <> 36321323789993292L Then
            Throw New Exception(String.Format(StatusResources.GetStatusText9(), Me.asCurrentFile))
         End If
      End If

      ' Skips the four bytes after the signature; the UInt32 at offset 12 is the number ReadImage
      ' adds one to when naming the next segment.
      reader.ReadBytes(4)
      Return reader.ReadUInt32()
   End Function

   ''' -----------------------------------------------------------------------------------------------------------------------
   ''' <summary>
   ''' Releases the resources used by this instance.
   ''' </summary>
   ''' -----------------------------------------------------------------------------------------------------------------------
   Public Sub Dispose() Implements IDisposable.Dispose
      ' The instance holds no reader as a field, since each method opens its own, so disposing
      ' only records that Dispose ran.
      Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub

   Protected Sub Dispose(ByVal disposing As Boolean)
      Me.disposed = True
   End Sub

End Class
