Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
''' <summary> Provides methods for dealing with Symbolic Links. </summary>
Public Class SymbolicLink

#Region " Methods "
    ''' <summary>
    ''' Any exception, or a target of Nothing, gives False.
    ''' </summary>
    Public Shared Function IsSymbolicLink(filePath As String) As Boolean
        Try
            Return ReadLinkTarget(filePath) IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function


#End Region

    Friend Shared Function ReadLinkTarget(ByVal fileOrFolder As String) As String
        Dim reparseDataBuffer As ReparseDataBuffer

        ' OpenReparsePoint opens the link itself rather than its target, and BackupSemantics lets
        ' directories be opened too.
        Using fileHandle As Microsoft.Win32.SafeHandles.SafeFileHandle = NativeMethods.CreateFile(fileOrFolder, NativeConstants.EFileAccess.GenericRead, NativeConstants.EFileShare.Read Or NativeConstants.EFileShare.Write Or NativeConstants.EFileShare.Delete, IntPtr.Zero, NativeConstants.ECreationDisposition.OpenExisting, NativeConstants.EFileAttributes.BackupSemantics Or NativeConstants.EFileAttributes.OpenReparsePoint, IntPtr.Zero)
            If fileHandle.IsInvalid Then
                Return Nothing
            End If

            Dim outBufferSize = Marshal.SizeOf(GetType(ReparseDataBuffer))


            Dim outBuffer As IntPtr = IntPtr.Zero
            Dim bytesReturned As Integer = 0
            Dim overlapped As New Threading.NativeOverlapped
            Try
                outBuffer = Marshal.AllocHGlobal(outBufferSize)
                Dim success As Boolean = NativeMethods.DeviceIoControl(fileHandle, NativeConstants.EIoControlCode.FsctlGetReparsePoint, IntPtr.Zero, 0, outBuffer, outBufferSize, bytesReturned, overlapped)
                fileHandle.Dispose()

                If Not success Then
                    Return Nothing
                End If
                reparseDataBuffer = Marshal.PtrToStructure(Of ReparseDataBuffer)(outBuffer)
            Finally
                Marshal.FreeHGlobal(outBuffer)
            End Try
        End Using

        ' Only a buffer whose ReparseTag field holds exactly this value is read further; any other
        ' reparse data yields Nothing.
        If reparseDataBuffer.ReparseTag <> Shell.ReparseTag.SymbolicLink Then
            Return Nothing
        End If

        ' PrintNameOffset is used as a byte offset and PrintNameLength as a byte count into PathBuffer, decoded
        ' as UTF-16.
        Dim filePath As String = Encoding.Unicode.GetString(reparseDataBuffer.PathBuffer, CInt(reparseDataBuffer.PrintNameOffset), CInt(reparseDataBuffer.PrintNameLength))

        ' Bit 0 of Flags marks a relative target, resolved against the link's own folder.
        ' Trimming the separator makes "C:\a\link\" resolve from "C:\a".
        If ((reparseDataBuffer.Flags And 1UI) = 1UI) Then
            ' Target is relative path.
            filePath = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(fileOrFolder.TrimEnd(Path.DirectorySeparatorChar)), filePath))
        End If

        Return filePath
    End Function
End Class
