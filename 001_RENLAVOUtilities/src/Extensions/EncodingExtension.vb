Imports System.IO
Imports System.Text

Namespace Extensions

   <HideModuleName()>
   Public Module EncodingExtension

      ''' <summary>
      ''' Returns decoded bytes as a string without the preamble
      ''' </summary>
      ''' <param name="e">This encoding to perform the decoding operation on the supplied bytes</param>
      ''' <param name="bytes">Bytes to decode</param>
      ''' <returns>Returns a string value</returns>
      ''' <remarks>Some applications do not support or recognize the preamble. 
      ''' For example, FileStream.Write() will emit UTF8 text files containing the preamble
      ''' then FileStream.Read() (or any other non encoding streamreader) will throw an 
      ''' IOException: Invalid token while parsing chapter:0 item:0 - Data at the root level is invalid.</remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function GetStringWithoutPreamble(e As Encoding, bytes() As Byte) As String

         If bytes Is Nothing Then
            Return String.Empty
         End If

         ' The preamble is skipped by its length only, so bytes must begin with it. A UTF-8
         ' preamble is 3 bytes, so a 5-byte input decodes its last 2.
         Dim preamble() As Byte = e.GetPreamble()
         Dim offset As Integer = preamble.Length
         Dim count As Integer = bytes.Length
         ' any preamble exists?
         If count <= offset Then
            Return String.Empty
         End If

         ' Holds the bytes after the preamble, count - offset elements in all.
         Dim content(count - offset - 1) As Byte
         Array.Copy(bytes, preamble.Length, content, 0, count - offset)

         Return e.GetString(content)

      End Function

   End Module

End Namespace
