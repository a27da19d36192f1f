Imports System.IO

Namespace Extensions

   <HideModuleName()>
   Public Module FileStreamExtension


      ''' <summary>
      ''' Low level file operation to set a file on disk as 'sparse'. Use for large database files.
      ''' </summary>
      ''' <param name="fs"></param>
      ''' <remarks>Thin provisioned disks allocate storage to an application, based on actual storage needed vs storage defined (Sizeon disk).
      ''' Thick provisioned disks allocate storage on disk, based on the size defined (Sizeon disk).</remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Sub SetSparse(ByVal fs As FileStream)

         Dim bytesReturned As Integer = 0
         Dim overlapped As New System.Threading.NativeOverlapped

         ' Marks the open file as sparse with a Windows control code. Both buffers are empty
         ' because the request carries no data. Only ranges that are never written or later zeroed
         ' can stay unallocated.
         NativeMethods.DeviceIoControl(fs.SafeFileHandle,
                                         NativeConstants.EIoControlCode.FsctlSetSparse,
                                         IntPtr.Zero,
                                         0,
                                         IntPtr.Zero,
                                         0,
                                         bytesReturned,
                                         overlapped)

      End Sub

      ''' <summary>
      ''' Determine if file is currently set as 'sparse'.
      ''' </summary>
      ''' <param name="fs">FileStream object</param>
      ''' <returns>Boolean; true if is file is set as 'sparse'</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function IsSparse(ByVal fs As FileStream) As Boolean

         ' Reads attributes by path, not by handle, so fs.Name must be a real file path. The
         ' result shows the disk state when called.
         Dim inf As New FileInfo(fs.Name)

         Return (inf.Attributes And FileAttributes.SparseFile) = FileAttributes.SparseFile

      End Function

      ''' <summary>
      ''' Returns all bytes from a file stream object
      ''' </summary>
      ''' <param name="fs"></param>
      ''' <returns>byte() array</returns>
      ''' <remarks>Reads from the beginning of the stream.</remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ReadAllBytes(fs As FileStream) As Byte()

         ' Rewinds first, so the result always starts at byte 0 and the stream is left at its end.
         fs.Seek(0, SeekOrigin.Begin)
         Dim offset As Integer = 0
         ' CType throws OverflowException for files of 2 GB or more, since one array holds the
         ' whole file.
         Dim count As Integer = CType(fs.Length, Integer)
         Dim buffer(count - 1) As Byte
         ' Read may return fewer bytes than asked, so it repeats until count reaches 0.
         While count > 0
            Dim readBytes As Integer = fs.Read(buffer, offset, count)
            offset += readBytes
            count -= readBytes
         End While

         Return buffer

      End Function

   End Module

End Namespace
