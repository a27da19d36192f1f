Imports System.IO
Imports System.Text

Namespace DiscUtils
    ''' <summary>
    ''' Provides utility methods commonly needed by file systems.
    ''' </summary>
    Public Class Utilities
        ''' <summary>
        ''' Only shared members; no instances are created.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Converts an array of bytes into a string. 
        ''' </summary>
        ''' <param name="data">The byte array to convert.</param>
        ''' <param name="offset">The starting point in the array to convert.</param>
        ''' <param name="count">The number of bytes to convert. The number of
        ''' bytes converted are then min(buffer.Length - count, count).</param>
        ''' <returns>The string</returns>
        Public Shared Function BytesToString(ByVal data As Byte(), ByVal offset As Integer, ByVal count As Integer) As String
            ' Each byte becomes the Char with the same code (0-255), with no text decoding. A
            ' count of 0 gives an empty string, and offset+count past the array end throws.
            Dim chars(count - 1) As Char

            For i As Integer = 0 To count - 1
                chars(i) = Convert.ToChar(data(i + offset))
            Next

            Return New String(chars)
        End Function

        ''' <summary>
        ''' Divides an integer, rounding up.
        ''' </summary>
        ''' <param name="numerator">The number to divide.</param>
        ''' <param name="denominator">The number to divide by.</param>
        ''' <returns>The result of dividing numerator by denominator, rounding up.</returns>
        Public Shared Function Ceil(ByVal numerator As Integer, ByVal denominator As Integer) As Integer
            ' Example: 10 and 4 give (10 + 3) \ 4 = 3. This holds for a non-negative numerator and
            ' positive denominator. A zero denominator throws, and a numerator near
            ' Integer.MaxValue overflows when denominator - 1 is added.
            Return (numerator + (denominator - 1)) \ denominator
        End Function


        ''' <summary>
        ''' Divides an long, rounding up.
        ''' </summary>
        ''' <param name="numerator">The number to divide.</param>
        ''' <param name="denominator">The number to divide by.</param>
        ''' <returns>The result of dividing numerator by denominator, rounding up.</returns>
        Public Shared Function Ceil(ByVal numerator As Long, ByVal denominator As Long) As Long
            ' Same rule as the Integer overload. Example: 1025 and 512 give 1536 \ 512 = 3.
            Return (numerator + (denominator - 1)) \ denominator
        End Function


        ''' <summary>
        ''' Calculates the log base 2 of an integer, rounding down.
        ''' </summary>
        ''' <param name="val">The number to calculate the log of.</param>
        ''' <returns>The smallest n such that 2^n &lt;= val</returns>
        Public Shared Function Log2(ByVal val As Integer) As Integer
            ' Zero must be rejected before the loop, since shifting 0 never yields a set low bit
            ' and the loop would not end.
            If val = 0 Then
                Throw New ArgumentException($"EN+++^*(\'*,&'&',!Y+++", $"EN+++^*(\*+++")
            End If

            Dim result As Integer = 0
            ' Counts trailing zero bits, i.e. the index of the lowest set bit.
            While (val And 1) <> 1
                val = val >> 1
                result += 1
            End While

            ' Only a positive power of two leaves exactly 1. Example: 8 gives 3, while 12 stops at
            ' 3 and throws. Negative values never reach 1 and also throw.
            If val = 1 Then
                Return result
            Else
                Throw New ArgumentException($"EN+++^*(\'*,&'&',!Y+++", $"EN+++^*(\*+++")
            End If
        End Function

        ''' <summary>
        ''' Reads all data in the buffer and returns it as an array.
        ''' </summary>
        ''' <param name="buffer">The buffer to read from.</param>
        ''' <returns>The contents of buffer</returns>
        Public Shared Function ReadAll(ByVal buffer As IBuffer) As Byte()
            ' Reads from position 0. A capacity above Int32.MaxValue fails in CInt before anything
            ' is read.
            Return Utilities.ReadFully(buffer, 0, CInt(buffer.Capacity))
        End Function

        ''' <summary>
        ''' Reads a big-endian encoded DateTime from a stream.
        ''' </summary>
        ''' <param name="buffer">The buffer to read from.</param>
        ''' <param name="offset">The file_offset within the buffer to read from.</param>
        ''' <returns>The read DateTime.</returns>
        Public Shared Function ReadDateTime(ByVal buffer As Byte(), ByVal offset As Integer) As DateTime
            ' The 8 bytes at offset are read little-endian and passed as a file-time count to
            ' DateConverter.FromFiletime.
            Return DateConverter.FromFiletime(Utilities.ToInt64LittleEndian(buffer, offset))
        End Function

        ''' <summary>
        ''' Reads exactly the requested number of bytes from the buffer, looping if necessary.
        ''' </summary>
        ''' <param name="buffer">The buffer to read from.</param>
        ''' <param name="pos">The file_offset within the buffer where the data to read starts.</param>
        ''' <param name="count">The number of bytes to read.</param>
        ''' <returns>An array of bytes.  If the returned array is less than <paramref name="count"/></returns>
        Public Shared Function ReadFully(ByVal buffer As IBuffer, ByVal pos As Long, ByVal count As Integer) As Byte()
            ' A count of 0 yields an empty array.
            Dim result As Byte() = New Byte(count - 1) {}
            Dim totalRead As Integer = Utilities.ReadFully(buffer, pos, result, 0, count)

            ' A short read throws instead of returning a partly filled array.
            If totalRead = count Then
                Return result
            Else
                Throw New IOException($"EN+++p/>$)Y+++" & count & $"EN+++Xf)'$,;+++")
            End If
        End Function

        ''' <summary>
        ''' Reads exactly the requested number of bytes from the buffer, looping if necessary.
        ''' </summary>
        ''' <param name="buffer">The buffer to read from.</param>
        ''' <param name="pos">The file_offset within the buffer where the data to read starts.</param>
        ''' <param name="data">The array to fill.</param>
        ''' <param name="offset">The file_offset within <paramref name="data"/> to write the first byte read.</param>
        ''' <param name="length">The number of bytes to read.</param>
        ''' <returns>The number of bytes read, which may be less than <c>count</c> if the
        ''' end of the buffer is reached.</returns>
        Public Shared Function ReadFully(ByVal buffer As IBuffer, ByVal pos As Long, ByVal data As Byte(), ByVal offset As Integer, ByVal length As Integer) As Integer
            Dim totalRead As Integer = 0
            ' The loop ends when a read returns 0 (no more data) or the total reaches length. If
            ' the first read returns 0, the result is 0.
            Dim numRead As Integer = buffer.Read(pos, data, offset, length)

            While numRead > 0
                totalRead += numRead
                If totalRead = length Then
                    Exit While
                End If
                ' Each retry moves both the source position and the destination offset on by the
                ' bytes read so far.
                numRead = buffer.Read(pos + totalRead, data, offset + totalRead, length - totalRead)
            End While

            Return totalRead
        End Function

        ''' <summary>
        ''' Rounds up a value to the next multiple of a unit size.
        ''' </summary>
        ''' <param name="value">The value to round up.</param>
        ''' <param name="unit">The unit size.</param>
        ''' <returns>The result of rounding <c>value</c> up to the next multiple of
        ''' <c>unit</c>.</returns>
        Public Shared Function RoundUp(ByVal value As Long, ByVal unit As Long) As Long
            ' Example: 1000 with unit 512 gives Ceil 2, so 1024. An exact multiple such as 1024 is
            ' returned unchanged.
            Return Utilities.Ceil(value, unit) * unit
        End Function

        ''' <summary>
        ''' Rounds up a value to the next multiple of a unit size.
        ''' </summary>
        ''' <param name="value">The value to round up.</param>
        ''' <param name="unit">The unit size.</param>
        ''' <returns>The result of rounding <c>value</c> up to the next multiple of
        ''' <c>unit</c>.</returns>
        Public Shared Function RoundUp(ByVal value As Integer, ByVal unit As Integer) As Integer
            Return Utilities.Ceil(value, unit) * unit
        End Function

        ''' <summary>
        ''' Converts 16 bytes into a GUID using the Windows byte order.
        ''' </summary>
        ''' <param name="buffer">The buffer to convert.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to convert.</param>
        ''' <returns>The converted GUID.</returns>
        Public Shared Function ToGuidLittleEndian(ByVal buffer As Byte(), ByVal offset As Integer) As Guid
            ' The bytes are copied out because the Guid byte-array constructor needs exactly 16
            ' bytes. Fewer than 16 bytes after offset makes Array.Copy throw.
            Dim sizedBuffer(15) As Byte
            Array.Copy(buffer, offset, sizedBuffer, 0, 16)
            Return New Guid(sizedBuffer)
        End Function

        ''' <summary>
        ''' Converts 4 bytes into an Int32 using the little-endian byte order.
        ''' </summary>
        ''' <param name="buffer">The buffer to convert.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to convert.</param>
        ''' <returns>The converted value.</returns>
        Public Shared Function ToInt32LittleEndian(ByVal buffer As Byte(), ByVal offset As Integer) As Integer
            ' The unsigned bits are reinterpreted through a byte round trip, so values of
            ' &H80000000 and above turn negative instead of overflowing in CInt. Example:
            ' &HFFFFFFFFUI becomes -1.
            Return System.BitConverter.ToInt32(System.BitConverter.GetBytes(Utilities.ToUInt32LittleEndian(buffer, offset)), 0)
        End Function

        ''' <summary>
        ''' Converts 8 bytes into a Int64 using the little-endian byte order.
        ''' </summary>
        ''' <param name="buffer">The buffer to convert.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to convert.</param>
        ''' <returns>The converted value.</returns>
        Public Shared Function ToInt64LittleEndian(ByVal buffer As Byte(), ByVal offset As Integer) As Long
            Return System.BitConverter.ToInt64(System.BitConverter.GetBytes(Utilities.ToUInt64LittleEndian(buffer, offset)), 0)
        End Function

        ''' <summary>
        ''' Converts 2 bytes into a UInt16 using the little-endian byte order.
        ''' </summary>
        ''' <param name="buffer">The buffer to convert.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to convert.</param>
        ''' <returns>The converted value.</returns>
        Public Shared Function ToUInt16LittleEndian(ByVal buffer As Byte(), ByVal offset As Integer) As UShort
            ' The byte at offset+1 is the high byte. Example: {&H34, &H12} gives &H1234.
            Return CUShort(((CUInt(buffer(offset + 1)) << 8) And &HFF00) Or
                         ((CUInt(buffer(offset)) << 0) And &HFF))
        End Function

        ''' <summary>
        ''' Converts 4 bytes into a UInt32 using the little-endian byte order.
        ''' </summary>
        ''' <param name="buffer">The buffer to convert.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to convert.</param>
        ''' <returns>The converted value.</returns>
        Public Shared Function ToUInt32LittleEndian(ByVal buffer As Byte(), ByVal offset As Integer) As UInteger
            ' The byte at offset is least significant. Example: {&H78, &H56, &H34, &H12} gives
            ' &H12345678.
            Return (CUInt(buffer(offset + 3)) << 24 And &HFF000000) Or
                   (CUInt(buffer(offset + 2)) << 16 And &HFF0000) Or
                   (CUInt(buffer(offset + 1)) << 8 And &HFF00) Or
                   (CUInt(buffer(offset + 0)) << 0 And &HFF)
        End Function

        ''' <summary>
        ''' Converts a UInt16 into a byte array using little-endian byte order.
        ''' </summary>
        ''' <param name="val">The value to convert.</param>
        ''' <param name="buffer">The destination byte array.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to write the LSB.</param>
        Public Shared Sub WriteBytesLittleEndian(ByVal val As UShort, ByVal buffer As Byte(), ByVal offset As Integer)
            ' LSB first. Example: &H1234 is written as &H34 then &H12.
            buffer(offset) = CByte(val And &HFF)
            buffer(offset + 1) = CByte((val >> 8) And &HFF)
        End Sub

        ''' <summary>
        ''' Converts 8 bytes into a UInt64 using the little-endian byte order.
        ''' </summary>
        ''' <param name="buffer">The buffer to convert.</param>
        ''' <param name="offset">The file_offset within <c>buffer</c> to convert.</param>
        ''' <returns>The converted value.</returns>
        Public Shared Function ToUInt64LittleEndian(ByVal buffer As Byte(), ByVal offset As Integer) As ULong
            ' The high word comes from offset+4. It is widened with CULng before the shift,
            ' because a 32-bit shift of a UInteger would not move its bits out.
            Return (CULng(Utilities.ToUInt32LittleEndian(buffer, offset + 4)) << 32) Or
                    Utilities.ToUInt32LittleEndian(buffer, offset + 0)
        End Function

        ''' <summary>
        ''' Formats a 32-bit volume serial number as a string.
        ''' </summary>
        ''' <param name="value">The value to format.</param>
        ''' <returns>The volume serial number as a string.</returns>
        Public Shared Function FormatVolumeSerial(ByVal value As UInteger) As String
            ' Example: &H12345678 splits into &H1234 and &H5678, passed to the format in that
            ' order.
            Dim topHalf As UInteger = (value And &HFFFF0000UI) >> 16
            Dim bottomHalf As UInteger = value And CUInt(&HFFFF)

            Return String.Format($"EN+++Ac/2*Q++++76-'&Ac/2*Q+++", topHalf, bottomHalf)
        End Function
    End Class
End Namespace
