Imports System.IO
Imports System.Security.Cryptography

Namespace Extensions

   <HideModuleName()>
   Public Module ByteArrayExtension

      ''' <summary>
      ''' Append two byte() into one
      ''' </summary>
      ''' <param name="a">1st byte()</param>
      ''' <param name="b">2nd byte()</param>
      ''' <returns>Returns a byte()</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function Append(a As Byte(), b As Byte()) As Byte()

         ' Both Nothing gives Nothing. If only one is Nothing, the other array itself is returned,
         ' not a copy, so later writes to the result also change the caller's array.
         If a Is Nothing AndAlso b Is Nothing Then
            Return Nothing
         End If
         If a Is Nothing Then
            Return b
         End If
         If b Is Nothing Then
            Return a
         End If

         ' The bound is the last index, so 3 + 2 bytes gives New Byte(4), which holds five
         ' elements. The a bytes come first, then the b bytes.
         Dim c As Byte() = New Byte(a.Length + b.Length - 1) {}
         Array.Copy(a, 0, c, 0, a.Length) ' first block
         Array.Copy(b, 0, c, a.Length, b.Length) ' second block
         Return c

      End Function

      ''' <summary>
      ''' Determine if supplied byte() is big enough to contain index and meets number of bytes requested to read
      ''' </summary>
      ''' <param name="bytes">byte() to read</param>
      ''' <param name="index">Zero based index into byte() to start reading</param>
      ''' <param name="count">Number of bytes to read</param>
      ''' <returns>True if exists, otherwise False</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function CanRead(bytes As Byte(), index As Integer, count As Integer) As Boolean

         ' HasIndexOf rejects Nothing, empty and out-of-range indexes, so even a count of 0 on an
         ' empty array gives False.
         If Not bytes.HasIndexOf(index) Then
            Return False
         End If
         If count < 0 Then
            Return False
         End If
         ' The read may end exactly at the array end. For a length of 10 at index 8, count 2
         ' passes (10 <= 10) and count 3 fails.
         Return (index + count) <= bytes.Count

      End Function

      ''' <summary>
      ''' Compute an MD5 checksum of a byte() as a hexidecimal string
      ''' </summary>
      ''' <param name="bytes">byte() to hash</param>
      ''' <returns>String</returns>
      ''' <remarks>Each component of the byte array will be formatted to hexidecimal form</remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function ComputeHash(ByVal bytes() As Byte) As String

         Using crypt As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            ' BitConverter.ToString separates bytes with dashes. Removing them leaves 32 uppercase
            ' hex characters for the 16-byte MD5 digest.
            Return crypt.ComputeHash(bytes).ToHexString().Replace("-", String.Empty)

         End Using

      End Function

      ''' <summary>
      ''' Compute an MD5 checksum of a byte()
      ''' </summary>
      ''' <param name="bytes">byte() to hash</param>
      ''' <returns>byte()</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ComputeMD5(bytes As Byte()) As Byte()

         ' Returns the raw 16-byte digest, not text. Use ComputeHash for the hex string.
         Using md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()

            Return md5.ComputeHash(bytes)

         End Using

      End Function

      ''' <summary>
      ''' Determine if supplied byte array only contains zeros
      ''' </summary>
      ''' <param name="buffer"></param>
      ''' <returns></returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function ContainsOnlyNullBytes(buffer() As Byte) As Boolean

         ' Nothing or empty gives False, so False does not prove that some byte is nonzero.
         If buffer.IsNullOrEmpty() Then
            Return False
         End If

         For Each b As Byte In buffer
            If b <> 0 Then
               Return False
            End If
         Next

         Return True

      End Function

      ''' <summary>
      ''' Determine if an index exists within a byte()
      ''' </summary>
      ''' <param name="bytes"></param>
      ''' <param name="index"></param>
      ''' <returns>True if valid</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function HasIndexOf(bytes As Byte(), index As Integer) As Boolean

         ' The valid range is 0 to Length - 1. Nothing or empty arrays have no valid index.
         If index <= -1 OrElse
            bytes.IsNullOrEmpty OrElse
            bytes.Count <= index Then
            Return False
         End If

         Return True

      End Function

      ''' <summary>
      ''' Lists every start position of pattern at or after startIndex. Pattern must hold at least
      ''' one byte, because its first byte picks the candidate positions.
      ''' </summary>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IndexOfAll(ByVal bytes() As Byte,
                                 ByVal pattern() As Byte,
                                 ByVal startIndex As Integer) As List(Of Integer)

         Dim AllIndexes As New List(Of Integer)
         Dim search As Integer = System.Array.IndexOf(bytes, pattern(0), startIndex)

         ' Stops when no candidate is left, or when fewer than pattern.Length bytes remain after
         ' the candidate.
         Do While (search >= 0) AndAlso (search <= (bytes.Length - pattern.Length))

            Dim compare(0 To pattern.Length - 1) As Byte
            Buffer.BlockCopy(bytes, search, compare, 0, pattern.Length)

            If compare.IsEqual(pattern) Then
               AllIndexes.Add(search)
            End If

            ' Resuming one past the last candidate keeps overlapping hits. Pattern AA in AAA gives
            ' 0 and 1.
            search = System.Array.IndexOf(bytes, pattern(0), search + 1)

         Loop

         Return AllIndexes

      End Function

      Private Function MatchesAt(source As Byte(), pattern As Byte(), offset As Integer) As Boolean

         Return Not pattern.Where(Function(value As Byte, index As Integer) index >= source.Length OrElse source(index + offset) <> value).Any()

      End Function

      ''' <summary>
      ''' Returns the first start of item in array, or -1. An empty item matches at 0.
      ''' </summary>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IndexOf(array As Byte(), item As Byte()) As Integer

         ' The last start tried is Length - item.Length, which keeps array(i + j) in range. If
         ' item is longer than array, the loop never runs.
         For i As Integer = 0 To array.Length - item.Length
            Dim found As Boolean = True
            For j As Integer = 0 To item.Length - 1
               If array(i + j) <> item(j) Then
                  found = False
                  Exit For
               End If
            Next
            If found Then
               Return i
            End If
         Next
         Return -1

      End Function

      ''' <summary>
      ''' Compares this byte array to the supplied byte array
      ''' </summary>
      ''' <param name="thisBuffer"></param>
      ''' <param name="buffer"></param>
      ''' <returns>True if match, otherwise False</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsEqual(thisBuffer As Byte(), buffer As Byte()) As Boolean

         ' Two Nothing or two empty arrays compare as False, not equal.
         If thisBuffer.IsNullOrEmpty OrElse
            buffer.IsNullOrEmpty Then
            Return False
         End If

         If thisBuffer.Length <> buffer.Length Then
            Return False
         End If

         For i As Integer = 0 To thisBuffer.Length - 1
            If thisBuffer(i) <> buffer(i) Then
               Return False
            End If
         Next

         Return True

      End Function

      ''' <summary>
      ''' Determine if a byte() matches another byte()
      ''' </summary>
      ''' <param name="buffer">Byte() to check</param>
      ''' <param name="byteArray">Byte() to check against</param>
      ''' <returns>True if match</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsMatch(buffer As Byte(), ParamArray byteArray() As Byte) As Boolean

         ' The ParamArray lets callers list bytes inline, as buffer.IsMatch(1, 2, 3). The whole
         ' buffer must match, so the lengths must be equal.
         If buffer.IsNullOrEmpty OrElse
            byteArray.IsNullOrEmpty() Then
            Return False
         End If

         If buffer.Length <> byteArray.Length Then
            Return False
         End If

         For i As Integer = 0 To byteArray.Count - 1
            If buffer(i) <> byteArray(i) Then
               Return False
            End If
         Next

         Return True

      End Function

      ''' <summary>
      ''' Determine if a byte() matches another byte()
      ''' </summary>
      ''' <param name="buffer">Byte() to check</param>
      ''' <param name="startIndex">Start index to begin search in buffer</param>
      ''' <param name="byteArray">Byte() to check against</param>
      ''' <returns>True if match</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsMatch(buffer As Byte(), startIndex As Integer, ParamArray byteArray() As Byte) As Boolean

         If buffer.IsNullOrEmpty OrElse
            byteArray.IsNullOrEmpty() Then
            Return False
         End If

         ' byteArray must fit entirely from startIndex. For a 10-byte buffer at start 7, three
         ' bytes fit (7 + 3 = 10) and four do not.
         If startIndex < 0 OrElse
            startIndex >= buffer.Length Then
            Return False
         End If

         If startIndex + byteArray.Length > buffer.Length Then
            Return False
         End If

         For i As Integer = 0 To byteArray.Count - 1
            If buffer(i + startIndex) <> byteArray(i) Then
               Return False
            End If
         Next

         Return True

      End Function

      ''' <summary>
      ''' Determine if a byte() matches another byte()
      ''' </summary>
      ''' <param name="buffer">Byte() to check</param>
      ''' <param name="startIndex">Start index to begin search in buffer</param>
      ''' <param name="count">Number of characters to compare</param>
      ''' <param name="byteArray">Byte() to check against</param>
      ''' <returns>True if match</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsMatch(buffer As Byte(), startIndex As Integer, count As Integer, ParamArray byteArray() As Byte) As Boolean

         If buffer.IsNullOrEmpty OrElse
            byteArray.IsNullOrEmpty() Then
            Return False
         End If

         If startIndex < 0 OrElse
            startIndex >= buffer.Length Then
            Return False
         End If

         ' Only the first count bytes of byteArray are compared. A count of 0 or less skips the
         ' loop and gives True.
         If startIndex + count > buffer.Length OrElse
            count > byteArray.Length Then
            Return False
         End If

         For i As Integer = 0 To count - 1
            If buffer(i + startIndex) <> byteArray(i) Then
               Return False
            End If
         Next

         Return True

      End Function

      ''' <summary>
      ''' Determines if supplied byte() is 'Nothing or Empty'
      ''' </summary>
      ''' <param name="buffer">Byte() to check</param>
      ''' <returns>True if is</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function IsNullOrEmpty(buffer As Byte()) As Boolean

         Return buffer Is Nothing OrElse
                buffer.Length = 0

      End Function

      ''' <summary>
      ''' Copies length elements from startIndex into a new array, so the result shares no storage
      ''' with data.
      ''' </summary>
      <System.Runtime.CompilerServices.Extension()>
      Public Function SubArray(Of T)(data As T(), startIndex As Integer, length As Integer) As T()

         Dim result() As T = New T(length - 1) {}
         Array.Copy(data, startIndex, result, 0, length)
         Return result

      End Function

      ''' <summary>
      ''' Format byte() to a string containing hexidecimal's. 
      ''' Example ??-??-??, etc
      ''' </summary>
      ''' <param name="inbuffer">Byte() to format into hexidecimals</param>
      ''' <returns>String</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      Public Function ToHexString(inbuffer As Byte()) As String

         ' Gives two uppercase hex digits per byte with dashes, as in the note below. An empty
         ' array gives an empty string.
         Return BitConverter.ToString(inbuffer)

         ' produces FB-80-05-00

      End Function

      ''' <summary>
      ''' Formats byte() into a string for readability
      ''' All control characters are formatted to ·
      ''' </summary>
      ''' <param name="inbuffer">byte() to format</param>
      ''' <returns>String</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToTextView(inbuffer As Byte()) As String

         If inbuffer Is Nothing OrElse
            inbuffer.Length = 0 Then
            Return String.Empty
         End If

         Dim charArray(inbuffer.Length - 1) As Char

         ' format control characters from the byte array for readibility
         For i As Integer = 0 To inbuffer.Length - 1
            Dim b As Byte = inbuffer(i)
            ' Only printable ASCII 32 to 126 is kept. Every other byte becomes one dot, so the
            ' text length always equals the byte count.
            If b >= 32 AndAlso
               b <= 126 Then
               charArray(i) = Convert.ToChar(b)
            Else
               charArray(i) = "·"c
            End If
         Next

         Return New String(charArray)

      End Function

      ''' <summary>
      ''' Factory method to return a memorystream from a buffer
      ''' </summary>
      ''' <param name="inBuffer">byte() to wrap in MemoryStream</param>
      ''' <returns>MemoryStream of buffer</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToMemoryStream(inBuffer As Byte()) As MemoryStream

         ' The MemoryStream wraps the caller's array without copying, so writes change that array
         ' and the stream cannot grow. Nothing gives Nothing instead of an exception.
         If inBuffer IsNot Nothing Then
            Return New MemoryStream(inBuffer)
         End If

         Return Nothing

      End Function

      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToMemoryStream(inBuffer As Byte(), index As Integer, count As Integer) As MemoryStream

         If inBuffer IsNot Nothing Then
            ' Position 0 of the stream is inBuffer(index). MemoryStream rejects an index and count
            ' that go past the array.
            Return New MemoryStream(inBuffer, index, count)
         End If

         Return Nothing

      End Function

      ''' <summary>
      ''' Factory method to return a stream from a buffer
      ''' </summary>
      ''' <param name="inBuffer">byte() to wrap in Stream</param>
      ''' <returns>Stream of buffer</returns>
      ''' <remarks></remarks>
      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToStream(inBuffer As Byte()) As Stream

         If inBuffer IsNot Nothing Then
            ' Same as ToMemoryStream, typed as Stream for callers that need only the base type.
            Return New MemoryStream(inBuffer)
         End If

         Return Nothing

      End Function

      <System.Runtime.CompilerServices.Extension()>
      <System.Diagnostics.DebuggerHidden()>
      Public Function ToStream(inBuffer As Byte(), index As Integer, count As Integer) As Stream

         If inBuffer IsNot Nothing Then
            Return New MemoryStream(inBuffer, index, count)
         End If

         Return Nothing

      End Function

      <System.Runtime.CompilerServices.Extension()>
      Public Function Truncate(ByVal inBuffer As Byte(), ByVal length As Integer) As Byte()

         ' Nothing, empty, or a negative length gives Nothing.
         If inBuffer.IsNullOrEmpty Then
            Return Nothing
         End If
         If length < 0 Then
            Return Nothing
         End If
         ' A longer length returns the same array, not a copy. An equal length still copies, and 0
         ' gives an empty array.
         If length > inBuffer.Length Then
            Return inBuffer
         End If

         Dim returnBuffer() As Byte = New Byte(length - 1) {}
         ' Keeps the first length bytes, so 5 bytes truncated to 3 keep indexes 0 to 2.
         Array.Copy(inBuffer, returnBuffer, length)
         Return returnBuffer

      End Function

   End Module

End Namespace
