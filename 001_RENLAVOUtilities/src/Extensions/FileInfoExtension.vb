Imports System.IO

Namespace Extensions

   <HideModuleName()>
   Public Module FileInfoExtension

      ''' <summary>
      ''' Determine if fi is read-able
      ''' </summary>
      ''' <param name="f"></param>
      ''' <returns>Boolean; true if is</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function CanRead(f As FileInfo) As Boolean

         Try

            ' FileShare.ReadWrite lets this succeed while another process has the file open for
            ' writing. A missing file, a lock or a denied access all give False.
            Using stream As FileStream = New FileStream(f.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
               Return stream.CanRead
            End Using

         Catch ex As Exception
            Return False
         End Try

      End Function

      ''' <summary>
      ''' Determine if fi is write-able
      ''' </summary>
      ''' <param name="f"></param>
      ''' <returns>Boolean; true if is</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function CanWrite(f As FileInfo) As Boolean

         Try

            ' FileMode.Open never creates or truncates, so a missing file gives False. The default
            ' share allows only readers, so another writer makes this False.
            Using stream As FileStream = New FileStream(f.FullName, FileMode.Open, FileAccess.Write)
               Return stream.CanWrite
            End Using

         Catch ex As Exception
            Return False
         End Try

      End Function

      ''' <summary>
      ''' Use to determine a zero length file
      ''' </summary>
      ''' <param name="f"></param>
      ''' <returns>True if is zero length</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsZeroLength(f As FileInfo) As Boolean

         ' Length comes from the FileInfo's cached state, and FileInfo throws
         ' FileNotFoundException for a missing file.
         Return (f.Length = 0)

      End Function

   End Module
End Namespace
