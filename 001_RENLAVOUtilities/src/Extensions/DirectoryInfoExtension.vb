Imports System.IO

Namespace Extensions

   <HideModuleName()>
   Public Module DirectoryInfoExtension

      ''' <summary>
      ''' Determine if supplied directory is writable
      ''' </summary>
      ''' <param name="di"></param>
      ''' <returns>Boolean; true if is</returns>
      ''' <remarks>This function creates a temporary file that can currupt files in a directory watcher</remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsWritable(ByVal di As IO.DirectoryInfo) As Boolean

         ' create a temp filename part
         Dim tempFile As String = System.IO.Path.GetRandomFileName()

         Dim dir As String = di.FullName

         ' A random-named file is created and then deleted, so a watcher on the folder sees both
         ' events. A missing folder raises DirectoryNotFoundException, an IOException, and gives
         ' False.
         Try

            Using fs As FileStream = File.Create(Path.Combine(dir, tempFile))
            End Using
            ' If the create succeeds but the delete throws IOException, the result is still False.
            File.Delete(Path.Combine(dir, tempFile))
            Return True

         Catch ex As UnauthorizedAccessException
            Return False
         Catch ex As AccessViolationException
            Return False
         Catch ex As IO.IOException
            Return False
         End Try

      End Function

      <System.Runtime.CompilerServices.Extension()>
      Public Function GetDirectoryList(di As DirectoryInfo) As List(Of String)

         ' GetDirectoryName drops the last segment, so C:\a\b gives "C:" and "a", the parts of the
         ' parent path.
         Dim directory As String = Path.GetDirectoryName(di.FullName)
         Dim dirList As New List(Of String)
         dirList.AddRange(directory.Split("\"c))

         Return dirList

      End Function

      ''' <summary>
      ''' Determine if a directory has no files
      ''' </summary>
      ''' <param name="di"></param>
      ''' <returns>True if empty</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsEmpty(di As DirectoryInfo) As Boolean

         ' Only files directly in the folder count, not subfolders. Enumeration stops at the first
         ' file found.
         Using enumerator As IEnumerator(Of FileInfo) = di.EnumerateFiles().GetEnumerator()

            Return Not enumerator.MoveNext()

         End Using

      End Function

   End Module


End Namespace
