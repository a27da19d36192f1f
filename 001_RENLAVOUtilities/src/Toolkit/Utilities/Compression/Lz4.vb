Imports RENLAVO.Utilities
Namespace Global.Toolkit.Utilities.Compression
   Public Class LZ4
#Region "Constants"
      ''' <summary>
      ''' Offset correction table for short matches
      ''' </summary>
      Private Shared ReadOnly ShortOffsetCorrections32() As Integer = {0, 3, 2, 3, 0, 0, 0, 0}
      ''' <summary>
      ''' Offset correction table for short matches in 64-bit decoding
      ''' </summary>
      Private Shared ReadOnly ShortOffsetCorrections64() As Integer = {0, 0, 0, -1, 0, 1, 2, 3}
#End Region

#Region "Methods"

#Region "Decompress"
      ''' <summary>
      ''' Decompresses a block using 4-byte match copies.
      ''' </summary>
      ''' <param name="src">The SRC.</param>
      ''' <param name="dst">The DST.</param>
      ''' <param name="src_0">The start position in src.</param>
      ''' <param name="dst_0">The start position in dst.</param>
      ''' <param name="dst_len">The length of the decompressed data.</param>
      ''' <returns>The number of bytes read from src, negative if the data is malformed.</returns>
      Public Shared Function LZ4_uncompress_safe32(src() As Byte, dst() As Byte, src_0 As Integer, dst_0 As Integer, dst_len As Integer) As Integer
         Dim i As Integer, current_block_size As Integer, match_0 As Integer, copiedLength As Integer
         Dim token As Byte
         Dim dec32Table As Integer() = ShortOffsetCorrections32
         Dim ip_0 As Integer = src_0
         Dim op_0 As Integer = dst_0
         Dim end_index As Integer = op_0 + dst_len
         Dim cpy_0 As Integer
         Dim match_End_index As Integer

         ' The last 5 bytes of dst are always literals
         Dim lastLiterals_Endindex As Integer = end_index - 5
         ' Limit for block copies of literals and matches
         Dim cpy_Endindex As Integer = end_index - 8
         ' Matches ending beyond this position are copied byte by byte at the end
         Dim Cpy_End_cpy As Integer = end_index - 8 - 0

         While True
            ' Read the token
            token = src(ip_0)
            ip_0 += 1

            ' Get the literal length
            i = token >> 4

            If i = 15 Then
               current_block_size = src(ip_0)
               ip_0 += 1
               While current_block_size = 255
                  i += 255
                  current_block_size = src(ip_0)
                  ip_0 += 1
               End While

               i += current_block_size

            End If

            cpy_0 = op_0 + i

            If cpy_0 > cpy_Endindex Then
               ' The last sequence must end exactly at the end of dst
               If cpy_0 <> end_index Then
                  Return -(ip_0 - src_0)
               End If

               ' The last sequence holds only literals
               CopyBytes(src, ip_0, dst, op_0, i)
               ip_0 += i
               Exit While
            End If

            ' Copy the literals
            If op_0 < cpy_0 Then
               copiedLength = CopyLiterals(src, ip_0, dst, op_0, cpy_0)
               ip_0 += copiedLength
               op_0 += copiedLength
            End If
            ip_0 -= op_0 - cpy_0
            op_0 = cpy_0

            ' Get the position of the repeating sequence
            match_0 = cpy_0 - ReadUInt16(src, ip_0)
            ip_0 += 2
            ' The match must not start before dst_0
            If match_0 < dst_0 Then
               Return -(ip_0 - src_0)
            End If

            ' Get the match length
            i = token And 15
            If i = 15 Then
               While src(ip_0) = 255
                  ip_0 += 1
                  i += 255
               End While
               i += src(ip_0)
               ip_0 += 1
            End If

            ' Copy the first bytes of the match
            If (op_0 - match_0) < 4 Then
               dst(op_0 + 0) = dst(match_0 + 0)
               dst(op_0 + 1) = dst(match_0 + 1)
               dst(op_0 + 2) = dst(match_0 + 2)
               dst(op_0 + 3) = dst(match_0 + 3)
               op_0 += 4
               match_0 += 4

               ' Correct the position for short offsets
               match_0 -= dec32Table(op_0 - match_0)
               Copy4(dst, match_0, op_0)
               op_0 += 0
               match_0 -= 0

            Else
               Copy4(dst, match_0, op_0)
               op_0 += 4
               match_0 += 4

            End If

            ' Get the end position of the match in dst
            match_End_index = (op_0 + i) - 0

            If match_End_index > Cpy_End_cpy Then
               If (match_End_index > lastLiterals_Endindex) Then
                  Return -(ip_0 - src_0)
               End If
               If op_0 < cpy_Endindex Then
                  current_block_size = CopyMatch(dst, match_0, op_0, cpy_Endindex)
                  match_0 += current_block_size
                  op_0 += current_block_size
               End If

               While op_0 < match_End_index
                  dst(op_0) = dst(match_0)
                  match_0 += 1
                  op_0 += 1
               End While

               op_0 = match_End_index
            Else
               If op_0 < match_End_index Then
                  CopyMatch(dst, match_0, op_0, match_End_index)

               End If
               op_0 = match_End_index
            End If
         End While

         Return ip_0 - src_0

      End Function
      ''' <summary>
      ''' Decompresses a block using 8-byte match copies.
      ''' </summary>
      ''' <param name="src">The SRC.</param>
      ''' <param name="dst">The DST.</param>
      ''' <param name="src_0">The start position in src.</param>
      ''' <param name="dst_0">The start position in dst.</param>
      ''' <param name="dst_len">The length of the decompressed data.</param>
      ''' <returns>System.Int32.</returns>
      Public Shared Function LZ4_uncompress_safe64(src() As Byte, dst() As Byte, src_0 As Integer, dst_0 As Integer, dst_len As Integer) As Integer
         Dim i As Integer, current_block_size As Integer, match_0 As Integer, copiedLength As Integer
         Dim token As UInt32
         Dim dec32Table As Integer() = ShortOffsetCorrections32
         Dim dec64Table() As Integer = ShortOffsetCorrections64
         Dim ip_0 As Integer = src_0
         Dim op_0 As Integer = dst_0
         Dim end_index As Integer = op_0 + dst_len
         Dim cpy_0 As Integer
         Dim match_End_index As Integer

         ' The last 5 bytes of dst are always literals
         Dim lastLiterals_Endindex As Integer = end_index - 5
         ' Limit for block copies of literals and matches
         Dim cpy_Endindex As Integer = end_index - 8
         ' Matches ending beyond this position are copied byte by byte at the end
         Dim Cpy_End_cpy As Integer = end_index - 8 - 4

         While True
            ' Read the token
            token = CUInt(src(ip_0))
            ip_0 += 1

            ' Get the literal length
            i = CType(token >> 4, Byte)
            If i = 15 Then
               current_block_size = src(ip_0)
               ip_0 += 1
               While current_block_size = 255
                  i += 255
                  current_block_size = src(ip_0)
                  ip_0 += 1
               End While

               i += current_block_size
            End If

            cpy_0 = op_0 + i

            If cpy_0 > cpy_Endindex Then
               ' The last sequence must end exactly at the end of dst
               If cpy_0 <> end_index Then
                  Return -(ip_0 - src_0)
               End If

               ' The last sequence holds only literals
               CopyBytes(src, ip_0, dst, op_0, i)
               ip_0 += i
               Exit While
            End If

            ' Copy the literals
            If op_0 < cpy_0 Then
               copiedLength = CopyLiterals(src, ip_0, dst, op_0, cpy_0)
               ip_0 += copiedLength
               op_0 += copiedLength
            End If
            ip_0 -= op_0 - cpy_0
            op_0 = cpy_0

            ' Get the position of the repeating sequence
            match_0 = cpy_0 - CType(ReadUInt16(src, ip_0), Integer)
            ip_0 += 2
            ' The match must not start before dst_0
            If match_0 < dst_0 Then
               Return -(ip_0 - src_0)
            End If

            ' Get the match length
            i = CInt(token And 15UL)
            If i = 15 Then
               While src(ip_0) = 255
                  ip_0 += 1
                  i += 255
               End While
               i += src(ip_0)
               ip_0 += 1
            End If

            ' Copy the first bytes of the match
            If (op_0 - match_0) < 8 Then

               Dim decTable As Integer = dec64Table(op_0 - match_0)

               dst(op_0 + 0) = dst(match_0 + 0)
               dst(op_0 + 1) = dst(match_0 + 1)
               dst(op_0 + 2) = dst(match_0 + 2)
               dst(op_0 + 3) = dst(match_0 + 3)
               op_0 += 4
               match_0 += 4

               ' Correct the position for short offsets
               match_0 -= dec32Table(op_0 - match_0)
               Copy4(dst, match_0, op_0)
               op_0 += 4
               match_0 -= decTable

            Else
               Copy8(dst, match_0, op_0)
               op_0 += 8
               match_0 += 8
            End If

            ' Get the end position of the match in dst
            match_End_index = (op_0 + i) - 4

            If match_End_index > Cpy_End_cpy Then
               If (match_End_index > lastLiterals_Endindex) Then
                  Return -(ip_0 - src_0)
               End If

               If op_0 < cpy_Endindex Then
                  current_block_size = CopyMatch(dst, match_0, op_0, cpy_Endindex)
                  match_0 += current_block_size
                  op_0 += current_block_size
               End If

               While op_0 < match_End_index
                  dst(op_0) = dst(match_0)
                  match_0 += 1
                  op_0 += 1
               End While

               op_0 = match_End_index
            Else
               If op_0 < match_End_index Then
                  CopyMatch(dst, match_0, op_0, match_End_index)

               End If
               op_0 = match_End_index
            End If
         End While

         Return ip_0 - src_0

      End Function
#End Region
#Region "Private"
      ''' <summary>
      ''' Copies a number of bytes from one array to another.
      ''' </summary>
      ''' <param name="src">The source array.</param>
      ''' <param name="src_index">The position in the source array.</param>
      ''' <param name="dst">The target array.</param>
      ''' <param name="dst_index">The position in the target array.</param>
      ''' <param name="length">The number of bytes.</param>
      Private Shared Sub CopyBytes(src() As Byte, src_index As Integer, dst() As Byte, dst_index As Integer, length As Integer)
         If length >= 16 Then
            System.Buffer.BlockCopy(src, src_index, dst, dst_index, length)
            Return
         End If

         While length >= 8
            dst(dst_index) = src(src_index)
            dst(dst_index + 1) = src(src_index + 1)
            dst(dst_index + 2) = src(src_index + 2)
            dst(dst_index + 3) = src(src_index + 3)
            dst(dst_index + 4) = src(src_index + 4)
            dst(dst_index + 5) = src(src_index + 5)
            dst(dst_index + 6) = src(src_index + 6)
            dst(dst_index + 7) = src(src_index + 7)
            length -= 8
            src_index += 8
            dst_index += 8
         End While

         While length >= 4
            dst(dst_index) = src(src_index)
            dst(dst_index + 1) = src(src_index + 1)
            dst(dst_index + 2) = src(src_index + 2)
            dst(dst_index + 3) = src(src_index + 3)
            length -= 4
            src_index += 4
            dst_index += 4
         End While

         ' The simplest copy
         Dim copyNext As Boolean = length > 0
         length -= 1
         While copyNext
            dst(dst_index) = src(src_index)
            src_index += 1
            dst_index += 1
            copyNext = length > 0
            length -= 1
         End While

      End Sub

      ''' <summary>
      ''' Copies 4 bytes within the buffer, starting with the last one.
      ''' </summary>
      ''' <param name="buffer">The buffer.</param>
      ''' <param name="src_index">The source position.</param>
      ''' <param name="dst_index">The target position.</param>
      Private Shared Sub Copy4(buffer() As Byte, src_index As Integer, dst_index As Integer)
         buffer(dst_index + 3) = buffer(src_index + 3)
         buffer(dst_index + 2) = buffer(src_index + 2)
         buffer(dst_index + 1) = buffer(src_index + 1)
         buffer(dst_index) = buffer(src_index)
      End Sub

      ''' <summary>
      ''' Copies 8 bytes within the buffer, starting with the last one.
      ''' </summary>
      ''' <param name="buffer">The buffer.</param>
      ''' <param name="src_index">The source position.</param>
      ''' <param name="dst_index">The target position.</param>
      Private Shared Sub Copy8(buffer() As Byte, src_index As Integer, dst_index As Integer)
         buffer(dst_index + 7) = buffer(src_index + 7)
         buffer(dst_index + 6) = buffer(src_index + 6)
         buffer(dst_index + 5) = buffer(src_index + 5)
         buffer(dst_index + 4) = buffer(src_index + 4)
         buffer(dst_index + 3) = buffer(src_index + 3)
         buffer(dst_index + 2) = buffer(src_index + 2)
         buffer(dst_index + 1) = buffer(src_index + 1)
         buffer(dst_index) = buffer(src_index)
      End Sub

      ''' <summary>
      ''' Reads a little-endian 16-bit unsigned integer.
      ''' </summary>
      ''' <param name="buffer">The buffer.</param>
      ''' <param name="index">The position.</param>
      ''' <returns>System.UInt16.</returns>
      Private Shared Function ReadUInt16(buffer() As Byte, index As Integer) As UInt16
         Return CType(buffer(index) Or (CInt(buffer(index + 1)) << 8), UInt16)
      End Function

      ''' <summary>
      ''' Copies a repeating sequence within the buffer up to the end position.
      ''' </summary>
      ''' <param name="buffer">The buffer.</param>
      ''' <param name="src_index">The position of the sequence.</param>
      ''' <param name="dst_index">The target position.</param>
      ''' <param name="end_index">The end position.</param>
      ''' <returns>The number of bytes copied.</returns>
      Private Shared Function CopyMatch(buffer() As Byte, src_index As Integer, dst_index As Integer, end_index As Integer) As Integer

         Dim seq_length As Integer = dst_index - src_index
         ' Don't copy more than the buffer can hold
         Dim result As Integer = end_index - dst_index
         Dim What_remains_of_the_length_to_move As Integer = result

         If seq_length >= 16 Then
            If seq_length >= result Then
               System.Buffer.BlockCopy(buffer, src_index, buffer, dst_index, result)
               Return result
            End If

            ' Copy whole sequences while they fit
            Do
               System.Buffer.BlockCopy(buffer, src_index, buffer, dst_index, seq_length)
               src_index += seq_length
               dst_index += seq_length
               What_remains_of_the_length_to_move -= seq_length
            Loop While What_remains_of_the_length_to_move >= seq_length
         End If

         While What_remains_of_the_length_to_move >= 4
            buffer(dst_index) = buffer(src_index)
            buffer(dst_index + 1) = buffer(src_index + 1)
            buffer(dst_index + 2) = buffer(src_index + 2)
            buffer(dst_index + 3) = buffer(src_index + 3)
            dst_index += 4
            src_index += 4
            What_remains_of_the_length_to_move -= 4
         End While

         ' The simplest copy
         Dim copyNext As Boolean = What_remains_of_the_length_to_move > 0
         What_remains_of_the_length_to_move -= 1
         While copyNext
            buffer(dst_index) = buffer(src_index)
            src_index += 1
            dst_index += 1
            copyNext = What_remains_of_the_length_to_move > 0
            What_remains_of_the_length_to_move -= 1
         End While
         Return result
      End Function

      ''' <summary>
      ''' Copies the literals between two positions of the target array.
      ''' </summary>
      ''' <param name="src">The source array.</param>
      ''' <param name="src_index">The position in the source array.</param>
      ''' <param name="dst">The target array.</param>
      ''' <param name="dst_index">The start position in the target array.</param>
      ''' <param name="dst_end">The end position in the target array.</param>
      ''' <returns>The length after a block copy, otherwise -1.</returns>
      Private Shared Function CopyLiterals(src() As Byte, src_index As Integer, dst() As Byte, dst_index As Integer, dst_end As Integer) As Integer

         Dim t As Integer = dst_end - dst_index
         If t >= 16 Then
            System.Buffer.BlockCopy(src, src_index, dst, dst_index, t)
            Return t
         End If

         While t >= 4
            dst(dst_index) = src(src_index)
            dst(dst_index + 1) = src(src_index + 1)
            dst(dst_index + 2) = src(src_index + 2)
            dst(dst_index + 3) = src(src_index + 3)
            t -= 4
            src_index += 4
            dst_index += 4
         End While

         ' The simplest copy
         Dim cpyResult As Boolean = t > 0
         t = t - 1
         While cpyResult
            dst(dst_index) = src(src_index)
            src_index += 1
            dst_index += 1
            cpyResult = t > 0
            t -= 1
         End While
         Return t
      End Function

#End Region
#End Region

   End Class
End Namespace
