Imports System.IO
Imports System.Numerics
Imports System.Text
Imports RENLAVO.Utilities.Converters
Imports RENLAVO.Utilities.Extensions

Namespace Extensions
    ''' <summary>
    ''' Extension methods on BinaryReader; HideModuleName lets callers use them without the module
    ''' name. BinaryReader reads little-endian, so the BE methods reorder bytes. Methods that use
    ''' Length, Position or Seek need a seekable BaseStream.
    ''' </summary>
    <HideModuleName()>
    Public Module BinaryReaderExtension
        ''' <summary>
        ''' Check if the count of bytes can be read.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        <Runtime.CompilerServices.Extension()>
        Public Function CanRead(reader As System.IO.BinaryReader, count As Int32) As Boolean
            ' A negative count is reported as unreadable; without this check Position + count
            ' would fall below Length and pass.
            If count < 0 Then Return False

            ' The sum is Int64, so a count near Int32.MaxValue cannot overflow.
            Return Reader.BaseStream.Position + count <= reader.BaseStream.Length
        End Function

        ''' <summary>
        ''' Check if the count of bytes can be read.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        <Runtime.CompilerServices.Extension()>
        Public Function CanRead(ByVal reader As System.IO.BinaryReader, ByVal count As UInt32) As Boolean
            Return reader.BaseStream.Position + count <= reader.BaseStream.Length
        End Function

        ''' <summary>
        ''' Gets how many bytes left to read in this reader.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function BytesLeft(reader As System.IO.BinaryReader) As Int64
            ' The result is negative when the position has been set beyond the end of the stream.
            Return reader.BaseStream.Length - reader.BaseStream.Position
        End Function

        ''' <summary>
        ''' Read all bytes from reader.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadAllBytes(reader As BinaryReader) As Byte()
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")

            ' Seekable streams are read in one call sized by the remaining length. An empty array
            ' comes back at or past the end.
            If reader.BaseStream.CanSeek Then
                Dim count As Long = (reader.BaseStream.Length - reader.BaseStream.Position)

                If count <= 0 Then Return {}

                Return reader.ReadBytes(count)
            Else
                ' Streams without a usable Length are copied in 4 KB chunks until Read returns 0.
                Using ms As New IO.MemoryStream
                    Dim chunk As Int32
                    Dim buffer As Byte()

                    ReDim buffer(4095)
                    Do
                        chunk = reader.Read(buffer, 0, buffer.Length)
                        If chunk > 0 Then ms.Write(buffer, 0, chunk)
                    Loop While chunk > 0

                    Return ms.ToArray
                End Using
            End If
        End Function

        ''' <summary>
        ''' Reads byte arrays to end.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadToEnd(reader As BinaryReader) As Byte()
            Dim left = reader.BaseStream.Length - reader.BaseStream.Position
            Dim cnt As Int32

            ' Returns Nothing, not an empty array, when nothing remains or when Int32.MaxValue
            ' bytes or more remain.
            If left <= 0 Then Return Nothing
            If left < Int32.MaxValue Then cnt = left Else Return Nothing

            ReDim ReadToEnd(cnt - 1)
            ' Reads through BaseStream directly rather than through the reader.
            reader.BaseStream.Read(ReadToEnd, 0, ReadToEnd.Count)
        End Function

        ''' <summary>
        ''' Fill buffer in reverse. Check boundaries to prevent overflow exception.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        ''' <returns>Buffer</returns>
        <Runtime.CompilerServices.Extension()>
        Public Function ReverseFillBuffer(reader As BinaryReader, count As Int32) As Byte()
            If count < 0 Then Throw New ArgumentOutOfRangeException("count", "Count must be >= 0.")
            If count = 0 Then Return {}

            Dim readerPos As Long

            ' The block ends at the current position, inclusive. At position 10 with count 4,
            ' bytes 7 to 10 are read.
            If reader.BaseStream.Position - (count - 1) > -1 Then
                readerPos = reader.BaseStream.Position - (count - 1)
                reader.BaseStream.Seek(readerPos, IO.SeekOrigin.Begin)

                ReverseFillBuffer = reader.ReadBytes(count)
            Else
                ' With fewer than count bytes before it, bytes 0 through the current position are
                ' returned, e.g. position 2 and count 5 give 3 bytes.
                Dim currentPos As Long = reader.BaseStream.Position
                readerPos = 0

                reader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                ReverseFillBuffer = reader.ReadBytes(currentPos + 1)
            End If

            ' The stream is left at the block's first byte, so repeated calls step backward. Bytes
            ' come back in stream order, not reversed.
            reader.BaseStream.Seek(readerPos, IO.SeekOrigin.Begin)
        End Function

        ''' <summary>
        ''' Moves stream position by the incremented number of bytes.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Number of bytes to increment the stream position.</param>
        <Runtime.CompilerServices.Extension()>
        Public Sub Skip(reader As BinaryReader, ByVal count As Int64)
            ' This is a relative seek: a negative count moves backward, and the stream must
            ' support seeking.
            reader.BaseStream.Seek(count, IO.SeekOrigin.Current)
        End Sub

        ''' <summary>
        ''' Reads an ANSI string with a specified code page.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        ''' <param name="codePage">Encoding code page</param>
        ''' <remarks>See System.Text for full list of code pages.</remarks>
        ''' <exception cref="ArgumentNullException"></exception>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadAnsiString(reader As BinaryReader, count As Int32, codePage As Int32) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")

            Dim buffer As Byte()

            Dim pos As Int64 = reader.BaseStream.Position
            Dim len As Int64 = reader.BaseStream.Length

            ' The count is clamped to the bytes left before reading.
            If (pos + count) > len Then count = len - pos

            buffer = reader.ReadBytes(count)

            Return Encoding.GetEncoding(codePage).GetString(buffer)
        End Function

        ''' <summary>
        ''' Reads an ANSI string with the specified Encoding object.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        ''' <param name="encoding">Encoding</param>
        ''' <remarks>See System.Text for full list of code pages.</remarks>
        ''' <exception cref="ArgumentNullException"></exception>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadAnsiString(reader As BinaryReader, count As Int32, encoding As Encoding) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If encoding Is Nothing Then Throw New ArgumentNullException("The Encoding object cannot be null.")
            ' There is no clamping here; ReadBytes returns fewer bytes than count at the end of
            ' the stream.
            If count < 0 Then Throw New ArgumentOutOfRangeException(NameOf(count), $"Parameter {NameOf(count)} cannot be less than zero.")

            Dim buffer As Byte() = reader.ReadBytes(count)

            Return encoding.GetString(buffer)
        End Function

        <Runtime.CompilerServices.Extension()>
        Public Function ReadAsciiString(ByVal reader As IO.BinaryReader, ByVal encoding As System.Text.Encoding, ByVal length As Integer) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If encoding Is Nothing Then Throw New ArgumentNullException("The Encoding object cannot be null.")
            If length < 0 Then Throw New ArgumentOutOfRangeException(NameOf(length), $"Parameter {NameOf(length)} cannot be less than zero.")

            ' All length bytes are consumed from the stream, wherever the terminator lies.
            Dim b() As Byte = reader.ReadBytes(length)
            ' The terminator is one code unit of zeros: 1 byte for single-byte encodings and
            ' UTF-8, 2 for UTF-16, 4 for UTF-32.
            Dim nullSize As Integer = encoding.GetByteCount(vbNullChar)
            Dim terminator(nullSize - 1) As Byte
            ' Only whole code units are tested, so the zero high byte of one UTF-16 character and
            ' the zero low byte of the next do not pass for a terminator.
            Dim i As Integer = -1
            For u As Integer = 0 To b.Length - nullSize Step nullSize
                If b.Skip(u).Take(nullSize).SequenceEqual(terminator) Then i = u : Exit For
            Next

            ' A terminator at the very first byte gives an empty string; without one the whole
            ' field is the string.
            If i = 0 Then Return String.Empty
            If i < 0 Then i = b.Length

            Dim p() As Byte = b.Take(i).ToArray

            b.ToList.RemoveRange(0, i)
            ReadAsciiString = encoding.GetString(p)
        End Function

        ''' <summary>
        ''' Reads a string based on an Encoding object. If the character data is unicode, set the encoding to System.Text.Encoding.Unicode.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="encoding">Encoding</param>
        ''' <param name="length">Length of string</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadString(ByVal reader As IO.BinaryReader, ByVal encoding As System.Text.Encoding, ByVal length As Integer) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If encoding Is Nothing Then Throw New ArgumentNullException("The Encoding object cannot be null.")
            If length < 0 Then Throw New ArgumentOutOfRangeException(NameOf(length), $"Parameter {NameOf(length)} cannot be less than zero.")

            Dim buffer() As Byte = reader.ReadBytes(length)

            Return encoding.GetString(buffer)
        End Function

        ''' <summary>
        ''' Reads pre-defined string data with a set size of bytes.
        ''' </summary>
        ''' <param name="reader">Binary reader</param>
        ''' <param name="encoding">Encoding</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadStringData(ByVal reader As IO.BinaryReader, ByVal encoding As System.Text.Encoding) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If encoding Is Nothing Then Throw New ArgumentNullException("The Encoding object cannot be null.")

            ' The UInt16 prefix is read little-endian and scaled by the width of one null
            ' character, so a prefix of 5 with UTF-16 gives 10 bytes. 65535 × 4 still fits in
            ' Int32.
            Dim byteCount As Int32 = reader.ReadUInt16 * encoding.GetByteCount(vbNullChar)
            Dim byteBuffer() As Byte = reader.ReadBytes(byteCount)

            Return encoding.GetString(byteBuffer)
        End Function

        ''' <summary>
        ''' Read null-terminated ANSI string using a specified code page.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="codePage">Encoding codepage</param>
        ''' <param name="maxLen">The maximum number of characters that will be read.</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadNullTerminatedAnsiString(reader As BinaryReader, codePage As Int32, maxLen As Int32) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If maxLen <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(maxLen), "Parameter must be non-zero value.")

            Dim buffer As New List(Of Byte)
            Dim b As Byte
            Dim cnt As Int32 = 0
            Dim encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(codePage)

            While (reader.BaseStream.Position < reader.BaseStream.Length)
                b = reader.ReadByte()

                ' The zero terminator is consumed but not stored. Reaching the end of the stream
                ' without one returns the bytes read so far.
                If b = 0 Then Exit While

                buffer.Add(b)
                cnt += 1

                ' More than maxLen non-zero bytes gives Nothing, with those bytes already
                ' consumed. With maxLen 3, "abcd" fails at the fourth byte.
                If cnt > maxLen Then Return Nothing
            End While

            Return encoding.GetString(buffer.ToArray)
        End Function

        ''' <summary>
        ''' Reads null-terminated ANSI string with specific character encoding.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="codePage">Codepage</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadNullTerminatedAnsiString(ByVal reader As IO.BinaryReader, ByVal codePage As Int32) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")

            Try
                Dim encoding As Text.Encoding = Text.Encoding.GetEncoding(codePage)
                Return ReadNullTerminatedAnsiString(reader, encoding)
            Catch
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Reads null-terminated ANSI string with specific character encoding.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="encoding">Character encoding</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadNullTerminatedAnsiString(ByVal reader As IO.BinaryReader, ByVal encoding As System.Text.Encoding) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If encoding Is Nothing Then Throw New ArgumentNullException("Character encoding object cannot be null.")

            Dim buf As New List(Of Byte)
            ' Reads in units as wide as one null character and stops at a unit whose bytes are
            ' all 0.
            Dim unitSize As Int32 = encoding.GetByteCount(vbNullChar)
            Dim ch() As Byte = reader.ReadBytes(unitSize)

            ' At the end of the stream ReadBytes returns an empty array and Max throws
            ' InvalidOperationException, so a missing terminator is not tolerated.
            Do Until ch.Max = 0
                buf.AddRange(ch)
                ch = reader.ReadBytes(unitSize)
            Loop

            Return encoding.GetString(buf.ToArray)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadNullTerminatedString(ByVal reader As IO.BinaryReader, ByVal encoding As System.Text.Encoding) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")
            If encoding Is Nothing Then Throw New ArgumentNullException("The Encoding object cannot be null.")

            Dim buffer As New List(Of Byte)
            Dim bc As Integer = encoding.GetByteCount(vbNullChar)
            Dim b() As Byte

            ' Stops at a unit whose bytes are all 0, or once the stream end follows a unit. The
            ' terminator is consumed and not stored.
            Do
                b = reader.ReadBytes(bc)
                If b.Max = 0 Then Exit Do
                buffer.AddRange(b)
            Loop While reader.BaseStream.Position < reader.BaseStream.Length

            Return encoding.GetString(buffer.ToArray)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadNullTerminatedString(ByVal reader As IO.BinaryReader, ByVal baseOffset As Int64, ByVal defaultOffset As Int64, ByVal unicodeOffset As Int64, ByVal encoding As System.Text.Encoding) As String
            Dim relOffset As Int64 = defaultOffset

            ' unicodeOffset wins only when positive and beyond defaultOffset, and then UTF-16
            ' little-endian replaces the given encoding. Example: base 100, default 8 and unicode
            ' 20 seek to 120 and read UTF-16.
            Select Case unicodeOffset > 0
                Case True
                    If unicodeOffset > defaultOffset Then
                        relOffset = unicodeOffset
                        encoding = System.Text.Encoding.Unicode
                    End If
            End Select

            reader.BaseStream.Seek(baseOffset + relOffset, IO.SeekOrigin.Begin)

            Return ReadNullTerminatedString(reader, encoding)
        End Function

        ''' <summary>
        ''' Reads null-terminated UTF-16 string.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadNullTerminatedUnicodeString(reader As BinaryReader) As String
            If reader Is Nothing Then Throw New ArgumentNullException("The BinaryReader object cannot be null.")

            Dim buffer As New List(Of Byte)
            Dim lowByte As Byte
            Dim highByte As Byte

            ' Only whole 2-byte units are read, so an odd trailing byte is left in the stream. The
            ' 00 00 terminator is consumed, not stored.
            Do While (reader.BaseStream.Position + 2) <= reader.BaseStream.Length
                lowByte = reader.ReadByte
                highByte = reader.ReadByte

                If lowByte = 0 AndAlso highByte = 0 Then Exit Do

                buffer.Add(lowByte)
                buffer.Add(highByte)
            Loop

            If buffer.Count = 0 Then Return String.Empty

            Return Encoding.Unicode.GetString(buffer.ToArray).TrimEnd(vbNullChar)
        End Function

        ''' <summary>
        ''' Reads a unicode string of the specified count of bytes, limited to the end of the stream.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadUnicodeString(reader As BinaryReader, count As Int32) As String
            Dim pos As Int64 = reader.BaseStream.Position
            Dim len As Int64 = reader.BaseStream.Length

            If (pos + count) > len Then count = len - pos

            Dim buffer As Byte() = reader.ReadBytes(count)

            Return Encoding.Unicode.GetString(buffer)
        End Function

        ''' <summary>
        ''' Reads a big-endian unicode string of the specified count of bytes, limited to the end of the stream.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        ''' <param name="count">Count of bytes</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadUnicodeStringBE(ByVal reader As IO.BinaryReader, ByVal count As Int32) As String
            Dim buffer(count - 1) As Byte
            Dim pos As Int64 = reader.BaseStream.Position
            Dim len As Int64 = reader.BaseStream.Length

            If (pos + count) > len Then count = len - pos

            buffer = reader.ReadBytes(count)

            Return Encoding.BigEndianUnicode.GetString(buffer)
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadUnicodeStringWithMaxLength(ByVal reader As IO.BinaryReader, ByVal maxByteLength As Int32) As String
            ReadUnicodeStringWithMaxLength = String.Empty

            Dim startOffset As Int64 = reader.BaseStream.Position
            Dim fileLength As Int64 = reader.BaseStream.Length
            Dim lowByte As Byte
            Dim highByte As Byte
            Dim totalByteLength As Int32

            ' Scans whole 2-byte units until a 00 00 unit or until maxByteLength bytes are
            ' consumed. The limit is checked after each unit, so at least one unit is taken when 2
            ' bytes remain.
            Do While (fileLength - reader.BaseStream.Position) >= 2
                lowByte = reader.ReadByte
                highByte = reader.ReadByte

                totalByteLength += 2

                If lowByte = 0 AndAlso highByte = 0 Then Exit Do
                If totalByteLength >= maxByteLength Then Exit Do
            Loop

            Dim byteCount As Int32 = (reader.BaseStream.Position - startOffset)

            If byteCount = 0 Then Return String.Empty

            ' Seeks back over the scanned bytes and reads them again, which needs a seekable
            ' stream. The position ends after them, terminator included.
            reader.BaseStream.Seek(-byteCount, IO.SeekOrigin.Current)

            Dim buffer(byteCount - 1) As Byte

            reader.Read(buffer, 0, byteCount)

            ' byteCount is a nonzero multiple of 2 here, so index byteCount - 2 is valid, and a
            ' trailing 00 00 unit is dropped. Example: 41 00 42 00 00 00 gives "AB" and advances 6
            ' bytes.
            If buffer(byteCount - 1) = 0 AndAlso buffer(byteCount - 2) = 0 Then
                ReadUnicodeStringWithMaxLength = Encoding.Unicode.GetString(buffer, 0, byteCount - 2)
            Else
                ReadUnicodeStringWithMaxLength = Encoding.Unicode.GetString(buffer)
            End If
        End Function

        ''' <summary>
        ''' Big endian-based reading of a double-precision floating-point (64-bit) number from the current stream position.
        ''' </summary>
        ''' <param name="reader">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadDoubleBE(reader As BinaryReader) As Double
            ' Bytes are stored last-first so that BitConverter, which uses host byte order, sees a
            ' big-endian value correctly on a little-endian host.
            Dim b(7) As Byte
            b(7) = reader.ReadByte
            b(6) = reader.ReadByte
            b(5) = reader.ReadByte
            b(4) = reader.ReadByte
            b(3) = reader.ReadByte
            b(2) = reader.ReadByte
            b(1) = reader.ReadByte
            b(0) = reader.ReadByte

            Return System.BitConverter.ToDouble(b, 0)
        End Function

        ''' <summary>
        ''' Reads a 16-byte globally unique identifier (GUID) from the stream. The current position of the stream is advanced by 16.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadGuid(ByVal br As System.IO.BinaryReader) As Guid
            ' Guid(Byte()) takes its first three fields little-endian, and throws
            ' ArgumentException if fewer than 16 bytes remain.
            ReadGuid = New Guid(br.ReadBytes(16))
        End Function

        ''' <summary>
        ''' Reads a big-endian 16-bit signed integer from the current stream and advances the current position of the stream by 2 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadInt16BE(br As BinaryReader) As Int16
            ' BinaryReader always reads little-endian. HostToNetworkOrder reverses the bytes on a
            ' little-endian host, giving the big-endian value.
            Return Net.IPAddress.HostToNetworkOrder(br.ReadInt16)
        End Function

        ''' <summary>
        ''' Reads a big-endian 24-bit signed integer from the current stream and advances the current position of the stream by 3 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadInt24BE(br As BinaryReader) As Int32
            Dim itemBuffer As Byte() = br.ReadBytes(3)

            ' There is no sign extension: the result is 0 to 16777215, so FF FF FF gives 16777215,
            ' not -1.
            Return (CInt(itemBuffer(0)) << 16) Or (CInt(itemBuffer(1)) << 8) Or (itemBuffer(2))
        End Function

        ''' <summary>
        ''' Reads a big-endian 32-bit signed integer from the current stream and advances the current position of the stream by 4 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadInt32BE(br As BinaryReader) As Int32
            Return Net.IPAddress.HostToNetworkOrder(br.ReadInt32)
        End Function

        ''' <summary>
        ''' Reads a big-endian 48-bit signed integer from the current stream and advances the current position of the stream by 6 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadInt48BE(br As BinaryReader) As Int64
            Dim itemBuffer As Byte() = br.ReadBytes(6)

            ' The value is built unsigned, so the result is 0 to 2^48 - 1 and never negative.
            Return ((CULng(itemBuffer(0)) << 40) Or (CULng(itemBuffer(1)) << 32) Or (CULng(itemBuffer(2)) << 24) Or (CULng(itemBuffer(3)) << 16) Or (CULng(itemBuffer(4)) << 8) Or (itemBuffer(5)))
        End Function

        ''' <summary>
        ''' Reads a big-endian 64-bit signed integer from the current stream and advances the current position of the stream by 8 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadInt64BE(br As BinaryReader) As Int64
            Return Net.IPAddress.HostToNetworkOrder(br.ReadInt64)
        End Function

        ''' <summary>
        ''' Big endian-based reading of a single-precision floating-point (32-bit) number from the current stream position.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadSingleBE(br As BinaryReader) As Single
            Dim b(3) As Byte

            b(3) = br.ReadByte()
            b(2) = br.ReadByte()
            b(1) = br.ReadByte()
            b(0) = br.ReadByte()

            Return System.BitConverter.ToSingle(b, 0)
        End Function

        ''' <summary>
        ''' Reads a sized big-endian unsigned integer from the current stream and advances the current position of the stream by the value of the count parameter.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        ''' <param name="count">Count of bytes to read. Allowed range of values is 8 to 1.</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadSizedUIntBE(ByVal br As IO.BinaryReader, ByVal count As Integer) As ULong
            Select Case count
                Case 1
                    Return br.ReadByte
                Case 2
                    Return br.ReadUInt16BE
                Case 4
                    Return br.ReadUInt32BE
                Case 8
                    Return br.ReadUInt64BE
                Case 3, 5, 6, 7
                    For i As Integer = 0 To count - 1
                        ' Sizes without a fixed-width reader are built one byte at a time, most
                        ' significant first. Example: 01 02 03 gives &H010203 = 66051.
                        ReadSizedUIntBE = (ReadSizedUIntBE << 8) + br.ReadByte
                    Next
                Case Else
                    Throw New ArgumentOutOfRangeException("Invalid length.")
            End Select
        End Function

        ''' <summary>
        ''' Reads a big-endian 16-bit unsigned integer from the current stream and advances the current position of the stream by 2 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadUInt16BE(br As BinaryReader) As UInt16
            Dim rev = br.ReadUInt16

            ' Swaps the two bytes: stream bytes 12 34 read as &H3412 and come back as &H1234.
            Return (&HFF And (rev >> 8)) Or (&HFF00 And (rev << 8))
        End Function

        ''' <summary>
        ''' Reads a big-endian 24-bit unsigned integer from the current stream and advances the current position of the stream by 3 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadUInt24BE(br As BinaryReader) As UInt32
            Dim pack As Byte() = New Byte(2) {}

            pack = br.ReadBytes(3)
            Return (CInt(pack(0)) << 16) Or (CInt(pack(1)) << 8) Or pack(2)
        End Function

        ''' <summary>
        ''' Reads a big-endian 32-bit unsigned integer from the current stream and advances the current position of the stream by 4 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadUInt32BE(br As BinaryReader) As UInt32
            Dim rev = br.ReadUInt32

            ' The & suffix makes each mask a Long, so &HFF000000& is the positive 4278190080
            ' rather than a negative Integer.
            Return (&HFF& And (rev >> 24)) Or (&HFF00& And (rev >> 8)) Or (&HFF0000& And (rev << 8)) Or (&HFF000000& And (rev << 24))
        End Function

        ''' <summary>
        ''' Reads a big-endian 64-bit unsigned integer from the current stream and advances the current position of the stream by 8 bytes.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadUInt64BE(br As BinaryReader) As UInt64
            Dim rev = br.ReadUInt64

            Return (&HFFUL And (rev >> 56)) Or (&HFF00UL And (rev >> 40)) Or (&HFF0000UL And (rev >> 24)) Or (&HFF000000UL And (rev >> 8)) Or (&HFF00000000UL And (rev << 8)) Or (&HFF0000000000UL And (rev << 24)) Or (&HFF000000000000UL And (rev << 40)) Or (&HFF00000000000000UL And (rev << 56))
        End Function

        ''' <summary>
        ''' Gets the stream offset where a variable-length integer is likely to start, in reverse order, given the last significant byte in the sequence.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        ''' <param name="lastByteOffset">Stream offset of the last byte in the sequence.</param>
        ''' <returns>Returns the stream offset where the variable-length integer starts. If the offset is outside the stream or the last byte is greater than 127, the return value is -1.</returns>
        <Runtime.CompilerServices.Extension()>
        Public Function GetVarIntStartOffset(br As BinaryReader, lastByteOffset As Int64) As Int64
            If lastByteOffset < 0 OrElse lastByteOffset >= br.BaseStream.Length Then Return -1

            Dim buffer() As Byte

            ' At most 8 bytes ending at lastByteOffset are examined, so the returned start is
            ' never more than 7 bytes before it. Near the stream start the window is cut at offset
            ' 0.
            If lastByteOffset - 7 > -1 Then
                br.BaseStream.Seek(lastByteOffset - 7, IO.SeekOrigin.Begin)
                buffer = br.ReadBytes(8)
            Else
                br.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                buffer = br.ReadBytes(lastByteOffset + 1)
            End If

            Dim i As Int32
            Dim stepCount As Int32

            For i = buffer.Length - 1 To 0 Step -1
                If stepCount = 0 Then
                    ' The final byte of a value must have its high bit clear. Otherwise -1 is
                    ' returned and the stream stays just after the window.
                    If buffer(i) > 127 Then
                        Return -1
                    End If
                Else
                    ' Walking backward, bytes with the high bit set belong to this value. The
                    ' first clear one ends the previous value and is not counted.
                    If buffer(i) < 128 Then
                        Exit For
                    End If
                End If

                stepCount += 1
            Next
            ' Example: with bytes 05 81 82 03 at offsets 10 to 13 and lastByteOffset 13, stepCount
            ' is 3 and the start is 11, where the stream is then left.
            Dim pos = (lastByteOffset - stepCount) + 1
            br.BaseStream.Seek(pos, IO.SeekOrigin.Begin)

            Return pos
        End Function

        ''' <summary>
        ''' Big-endian reader for VariantInt encoding for signed integers.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadVarIntBE(br As BinaryReader) As Int64
            Dim value = br.ReadVarUIntBE()
            Dim converter As New Int64Converter

            converter.UInt64 = value
            Return converter.Int64
        End Function

        ''' <summary>
        ''' Big-endian reader for VariantInt encoding for unsigned integers.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        <Runtime.CompilerServices.Extension()>
        Public Function ReadVarUIntBE(ByVal br As IO.BinaryReader) As ULong
            Dim result As ULong = 0UL, i As Int32 = 0

            ' Each of up to 8 leading bytes adds 7 bits, most significant group first, and its
            ' high bit says another byte follows.
            Do
                Dim b As Byte = br.ReadByte

                Dim group As UInt32 = (b And &H7F)

                result = (result << 7) Or group
                If ((b And &H80) = 0) Then Return result

                i += 1
            Loop While i <= 7

            ' A ninth byte is taken whole, so 8 × 7 + 8 = 64 bits fill the result. Example: 81 00
            ' gives (1 << 7) Or 0 = 128.
            Dim lastByte As Byte = br.ReadByte
            result = (result << 8) Or lastByte

            Return result
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadRawVarint64(ByVal br As IO.BinaryReader) As ULong
            Dim result As ULong = 0UL

            ' Groups come least significant first. At most 10 bytes are read; the tenth, at shift
            ' 63, keeps only its lowest bit, and a tenth byte with the high bit set throws.
            ' Example: AC 02 gives 44 Or (2 << 7) = 300.
            For shift = 0 To 63 Step 7
                Dim b As Int32 = br.ReadByte

                If b = -1 Then Throw SecureIoException.CreateTruncatedError()

                result = result Or (CULng(b And &H7F) << shift)

                If (b And &H80) = 0 Then
                    Return result
                End If
            Next
            Throw SecureIoException.CreateMalformedVarintError()
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadRawVarint32(ByVal br As IO.BinaryReader) As UInt32
            Dim result As UInteger = 0UI, shift As Integer = 0

            Do
                Dim b As Int32 = br.ReadByte

                If b = -1 Then Throw SecureIoException.CreateTruncatedError()

                ' Only the low 32 bits are kept; at shift 28 the upper bits of the fifth group
                ' fall off the UInteger.
                result = result Or (CUInt(b And &H7F) << shift)
                shift += 7
                If (b And &H80) = 0 Then
                    Return result
                End If
            Loop While shift < 32

            ' Bytes 6 to 10 of a longer encoding are consumed but add nothing, so the stream ends
            ' after the whole value. More than 10 bytes throws.
            While shift < 64
                Dim b As Int32 = br.ReadByte

                If b = -1 Then Throw SecureIoException.CreateTruncatedError()

                If 0 = (b And &H80) Then Return result

                shift += 7
            End While
            Throw SecureIoException.CreateMalformedVarintError()
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadSInt32(ByVal br As IO.BinaryReader) As Int32
            Return ZigZagCodec.FromZigZag32(ReadRawVarint32(br))
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadSInt64(ByVal br As IO.BinaryReader) As Int64
            Return ZigZagCodec.FromZigZag64(ReadRawVarint64(br))
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadVarInt(ByVal br As IO.BinaryReader) As Int32
            Dim b As Byte, current As Int32 = 0, shift As Int32 = 0

            Do
                b = br.ReadByte
                ' There is no length limit: bytes are read until one has the high bit clear.
                ' Example: 96 01 gives 22 + (1 << 7) = 150.
                current += (b And &H7F) << (7 * shift)
                shift += 1
            Loop While (b And &H80) <> 0

            Return current
        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadVarLong(ByVal br As System.IO.BinaryReader) As Int64
            Dim b As Byte, current As Int64 = 0, shift As Int32 = 0

            Do
                b = br.ReadByte
                ' CLng widens each group before the shift, so groups at shift 35 and above reach
                ' the upper 32 bits.
                current += CLng(b And &H7F) << (7 * shift)
                shift += 1
            Loop While (b And &H80) <> 0

            Return current
        End Function

        ''' <summary>
        ''' Reads a big integer appended to a BinaryReader instance.
        ''' </summary>
        ''' <param name="br">BinaryReader</param>
        ''' <param name="forceChunkSize">Forces the size of a reading chunk. This should be 4 or 8 bytes by default.</param>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ReadBigInteger(ByVal br As IO.BinaryReader, Optional ByVal forceChunkSize As Int32 = 8) As BigInteger?
            Dim header As UInt64 = br.ReadRawVarint64
            ' Header bit 0 is the sign and bits 4 and up are the chunk count; bits 1 to 3 are not
            ' used here. Example: header &H21 with the default chunk size means negative, 2
            ' chunks, 16 bytes.
            Dim isNegative As Boolean = (header And 1UL) = 1
            Dim totalChunks As Int32 = header >> 4
            Dim totalLengthInBytes As Int32 = totalChunks * forceChunkSize

            ' When too few bytes remain, Nothing is returned before any chunk is read, but the
            ' header stays consumed.
            If (br.BaseStream.Length - br.BaseStream.Position) < totalLengthInBytes Then Return Nothing

            Dim chunkBuffer As Byte()
            Dim buffer As New List(Of Byte)

            For i As Int32 = 0 To totalChunks - 1
                chunkBuffer = br.ReadBytes(forceChunkSize)

                If chunkBuffer.Length <> forceChunkSize Then Return Nothing
                buffer.AddRange(chunkBuffer)
            Next

            Dim bytes As Byte() = buffer.ToArray

            ' BigInteger reads the bytes as little-endian two's complement. A magnitude whose
            ' top byte has bit 7 set therefore gets a zero byte appended, so FF becomes FF 00 =
            ' 255 instead of -1. No chunks give zero.
            If bytes.Length > 0 AndAlso (bytes(bytes.Length - 1) And &H80) <> 0 Then
                Array.Resize(bytes, bytes.Length + 1)
                bytes(bytes.Length - 1) = 0
            End If

            Dim bi As New BigInteger(bytes)

            ' The sign comes only from the header bit.
            If isNegative Then
                bi = -bi
            End If

            Return bi
        End Function
    End Module
End Namespace
