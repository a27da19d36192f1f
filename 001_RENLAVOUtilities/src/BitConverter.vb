' Static helpers for moving between bytes, hex text, encoded strings and integers of different
' widths and byte orders. The single-value hex parsers share one pattern: TryParse with hex style,
' returning zero when parsing fails. Most string decoders return an empty string for null or empty
' input and trim NUL characters from the ends of the decoded text. The big-endian readers build
' integers byte by byte from a buffer offset. SwapEndian and SwitchEndian reverse byte order,
' working on a value, on a copy or in place.
#Region "Using Directives"
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports RENLAVO.Utilities.Extensions
#End Region

Public Class BitConverter

#Region "Public Static Methods"

  ''' <summary>
  ''' Returns an array holding count copies of value. A count of 0 gives an upper bound of -1 and so
  ''' an empty array.
  ''' </summary>
  Public Shared Function FillArray(ByVal value As Byte,
                                   ByVal count As Integer) As Byte()
    Dim arrBuffer(count - 1) As Byte

    For i As Integer = 0 To count - 1
      arrBuffer(i) = value
    Next

    Return arrBuffer
  End Function

  Public Shared Function GetByteLengthFromString(ByVal value As String,
                                                 ByVal encoding As Encoding) As Integer
    If String.IsNullOrEmpty(value) Then
      Return 0
    Else
      Return encoding.GetByteCount(value)
    End If
  End Function

  ''' <summary>
  ''' Uppercases the text first so that a-f pass, then accepts only character codes 48–57 (digits)
  ''' and 65–70 (A–F). Null or empty input returns False, and a "0x" prefix fails because of the x.
  ''' </summary>
  Public Shared Function IsHexString(ByVal hexString As String) As Boolean
    If String.IsNullOrEmpty(hexString) Then
      Return False
    Else
      hexString = hexString.ToUpperInvariant
      For Each chrKey As Char In hexString
        Select Case Convert.ToInt32(chrKey)
          Case 48 To 57, 65 To 70
          Case Else
            Return False
        End Select
      Next

      Return True
    End If
  End Function

  ''' <summary>
  ''' Accepts digits plus comma, minus and period, in any position and in any number. It checks the
  ''' characters only, not the shape of a number.
  ''' </summary>
  Public Shared Function IsNumeric(ByVal numericString As String) As Boolean
    If String.IsNullOrEmpty(numericString) Then
      Return False
    Else
      For Each chrKey As Char In numericString
        Select Case Convert.ToInt32(chrKey)
          Case 48 To 57, 44, 45, 46
          Case Else
            Return False
        End Select
      Next

      Return True
    End If
  End Function

  ''' <summary>
  ''' Pads hex text with zeros to bitCount/4 digits, four bits per digit. For example, "1A" padded
  ''' to 32 bits needs 8 - 2 = 6 zeros. Little-endian appends the zeros after the digits and
  ''' big-endian puts them in front. If the text is already longer than bitCount/4, the count is
  ''' negative and the String constructor throws.
  ''' </summary>
  Public Shared Function PadToBits(ByVal hexString As String,
                                   ByVal bitCount As Integer,
                                   Optional ByVal isLittleEndian As Boolean = True) As String
    Dim intLength As Integer = (bitCount \ 4) - hexString.Length

    If isLittleEndian Then
      hexString = hexString &
                  New String("0"c, intLength)
    Else
      hexString = New String("0"c, intLength) &
                  hexString
    End If

    Return hexString
  End Function

  ''' <summary>
  ''' HostToNetworkOrder reverses the bytes on a little-endian host and returns the value unchanged
  ''' on a big-endian one. The signed overloads rely on that.
  ''' </summary>
  Public Shared Function SwapEndian(ByVal value As Short) As Short
    Return IPAddress.HostToNetworkOrder(value)
  End Function

  Public Shared Function SwapEndian(ByVal value As Integer) As Integer
    Return IPAddress.HostToNetworkOrder(value)
  End Function

  Public Shared Function SwapEndian(ByVal value As Long) As Long
    Return IPAddress.HostToNetworkOrder(value)
  End Function

  ''' <summary>
  ''' The masks and shifts exchange the two bytes, so &amp;H1234 becomes &amp;H3412.
  ''' </summary>
  Public Shared Function SwapEndian(ByVal value As UShort) As UShort
    Return (&HFF And (value >> 8)) Or
           (&HFF00 And (value << 8))
  End Function

  ''' <summary>
  ''' Each term moves one byte to its mirrored position, so &amp;H12345678 becomes &amp;H78563412.
  ''' </summary>
  Public Shared Function SwapEndian(ByVal value As UInt32) As UInt32
    Return (&HFF And (value >> 24)) Or
           (&HFF00 And (value >> 8)) Or
           (&HFF0000 And (value << 8)) Or
           (&HFF000000 And (value << 24))
  End Function

  ''' <summary>
  ''' And binds tighter than Or, so the unparenthesised last four terms group the same way as the
  ''' first four.
  ''' </summary>
  Public Shared Function SwapEndian(ByVal value As ULong) As ULong
    Return (&HFFUL And (value >> 56)) Or
           (&HFF00UL And (value >> 40)) Or
           (&HFF0000UL And (value >> 24)) Or
           (&HFF000000UL And (value >> 8)) Or
           &HFF00000000UL And (value << 8) Or
           &HFF0000000000UL And (value << 24) Or
           &HFF000000000000UL And (value << 40) Or
           &HFF00000000000000UL And (value << 56)
  End Function

  ''' <summary>
  ''' Builds a reversed copy and leaves the input untouched. An empty buffer gives an upper bound of
  ''' -1 and an empty result.
  ''' </summary>
  Public Shared Function SwapEndian(ByVal buffer() As Byte) As Byte()
    Dim lngMaxIndex As Integer = buffer.Length - 1
    Dim arrBuffer(lngMaxIndex) As Byte

    For i As Integer = 0 To lngMaxIndex
      arrBuffer(i) = buffer(lngMaxIndex - i)
    Next

    Return arrBuffer
  End Function

  ''' <summary>
  ''' Exchanges the two hex digits of the byte, so &amp;HAB becomes &amp;HBA.
  ''' </summary>
  Public Shared Function SwapNibbles(ByVal value As Byte) As Byte
    Return CByte(((value And &HF) << 4) Or ((value And &HF0) >> 4))
  End Function

  ''' <summary>
  ''' Decodes with the given code page, then trims NUL characters from both ends only. NULs inside
  ''' the text stay.
  ''' </summary>
  Public Shared Function ToAnsiString(ByVal value() As Byte,
                                      ByVal codePage As Integer) As String
    If value.IsNullOrEmpty Then
      Return String.Empty
    Else
      Dim strWork As String = Encoding.GetEncoding(codePage).GetString(value)

      If String.IsNullOrEmpty(strWork) Then
        Return String.Empty
      Else
        Return strWork.Trim(Convert.ToChar(0))
      End If
    End If
  End Function

  Public Shared Function ToAnsiString(ByVal value() As Byte,
                                      ByVal count As Integer,
                                      ByVal codePage As Integer) As String
    If value.IsNullOrEmpty Then
      Return String.Empty
    Else
      ' Clamps count to the array length so that GetString does not read past the end.
      If count > value.Length Then
        count = value.Length
      End If

      Dim strWork As String = Encoding.GetEncoding(codePage).GetString(value, 0, count)

      If String.IsNullOrEmpty(strWork) Then
        Return String.Empty
      Else
        Return strWork.Trim(Convert.ToChar(0))
      End If
    End If
  End Function

  ''' <summary>
  ''' Zero is both the failure value and the result of parsing "00", so callers cannot tell the two
  ''' apart.
  ''' </summary>
  Public Shared Function ToByte(ByVal hexString As String) As Byte
    Dim bytResult As Byte

    Call Byte.TryParse(hexString,
                       NumberStyles.HexNumber,
                       Nothing,
                       bytResult)

    Return bytResult
  End Function

  ''' <summary>
  ''' Returns Nothing for empty or non-hex input, and also for any exception during conversion.
  ''' Odd-length text gets a leading zero, so "ABC" becomes "0ABC" and decodes to {&amp;H0A,
  ''' &amp;HBC}.
  ''' </summary>
  Public Shared Function ToByteArray(ByVal hexString As String) As Byte()
    Try
      If String.IsNullOrEmpty(hexString) Then
        Return Nothing
      End If

      If Not IsHexString(hexString) Then
        Return Nothing
      End If

      If hexString.Length Mod 2 <> 0 Then
        hexString = "0" &
                    hexString
      End If

      Dim intLength As Integer = hexString.Length
      Dim arrWork(intLength \ 2 - 1) As Byte
      For intIndex As Integer = 0 To intLength - 1 Step 2
        arrWork(intIndex \ 2) = Convert.ToByte(hexString.Substring(intIndex,
                                                                   2),
                                               16)
      Next

      Return arrWork
    Catch
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' HexNumber parses the bit pattern, so "FFFF" gives -1 rather than failing.
  ''' </summary>
  Public Shared Function ToInt16(ByVal hexString As String) As Short
    Dim shtResult As Short

    Call Short.TryParse(hexString,
                        NumberStyles.HexNumber,
                        Nothing,
                        shtResult)

    Return shtResult
  End Function

  Public Shared Function ToInt32(ByVal hexString As String) As Integer
    Dim intResult As Integer

    Call Integer.TryParse(hexString,
                          NumberStyles.HexNumber,
                          Nothing,
                          intResult)

    Return intResult
  End Function

  Public Shared Function ToInt64(ByVal hexString As String) As Long
    Dim lngResult As Long

    Call Long.TryParse(hexString,
                       NumberStyles.HexNumber,
                       Nothing,
                       lngResult)

    Return lngResult
  End Function

  ''' <summary>
  ''' Places hiPart in the upper 32 bits and adds lowPart below it; since the halves do not overlap,
  ''' adding works like Or. For example, hiPart 1 and lowPart 2 give 4,294,967,298. A hiPart with
  ''' its top bit set yields a negative Long.
  ''' </summary>
  Public Shared Function ToInt64(ByVal lowPart As UInt32,
                                 ByVal hiPart As UInt32) As Long
    Dim lngResult As Long

    lngResult += CType(hiPart, Long) << 32
    lngResult += CType(lowPart, Long)

    Return lngResult
  End Function

  ''' <summary>
  ''' System.BitConverter.ToString yields "0A-1B". Replacing each dash with \x and adding the prefix
  ''' gives "0x0A\x1B". Null or empty input gives an empty string.
  ''' </summary>
  Public Shared Function ToRegex(ByVal buffer() As Byte) As String
    Return If(buffer Is Nothing OrElse buffer.Length = 0,
              String.Empty,
              String.Format("0x{0}",
                            System.BitConverter.ToString(buffer).Replace("-", "\x")))
  End Function

  Public Shared Function ToSByte(ByVal hexString As String) As SByte
    Dim sbtResult As SByte

    Call SByte.TryParse(hexString,
                        NumberStyles.HexNumber,
                        Nothing,
                        sbtResult)

    Return sbtResult
  End Function

  ''' <summary>
  ''' Uses the same dashed form with the dashes removed, so {&amp;H0A, &amp;H1B} becomes "0A1B".
  ''' </summary>
  Public Shared Function ToString(ByVal buffer() As Byte) As String
    Return If(buffer Is Nothing OrElse buffer.Length = 0,
              String.Empty,
              System.BitConverter.ToString(buffer).Replace("-", String.Empty))
  End Function

  ''' <summary>
  ''' p1 becomes the high word, so &amp;H1234 and &amp;H5678 give &amp;H12345678.
  ''' </summary>
  Public Shared Function ToUint32(ByVal p1 As UInt16,
                                  ByVal p2 As UInt16) As UInt32
    Dim uinResult As UInt32

    uinResult += CType(p1, UInt32) << 16
    uinResult += CType(p2, UInt32)

    Return uinResult
  End Function

  Public Shared Function ToUint32(ByVal hexString As String) As UInt32
    Dim uinResult As UInt32

    Call UInt32.TryParse(hexString,
                         NumberStyles.HexNumber,
                         Nothing,
                         uinResult)

    Return uinResult
  End Function

  ''' <summary>
  ''' p1 is the most significant word and p4 the least, each shifted into its own 16 bits.
  ''' </summary>
  Public Shared Function ToUint64(ByVal p1 As UInt16,
                                  ByVal p2 As UInt16,
                                  ByVal p3 As UInt16,
                                  ByVal p4 As UInt16) As UInt64
    Dim ulnResult As UInt64

    ulnResult += CType(p1, UInt64) << 48
    ulnResult += CType(p2, UInt64) << 32
    ulnResult += CType(p3, UInt64) << 16
    ulnResult += CType(p4, UInt64)

    Return ulnResult
  End Function

  Public Shared Function ToUint64(ByVal hexString As String) As UInt64
    Dim ulnResult As UInt64

    Call UInt64.TryParse(hexString,
                         NumberStyles.HexNumber,
                         Nothing,
                         ulnResult)

    Return ulnResult
  End Function

  Public Shared Function ToUint64(ByVal highPart As UInt32,
                                  ByVal lowPart As UInt32) As UInt64
    ' Comparing with Nothing compares with zero here. That branch returns lowPart widened, which
    ' is the same value the shift-and-Or path would give.
    If highPart = Nothing Then
      Return lowPart
    Else
      Return CType(highPart, UInt64) << 32 Or lowPart
    End If
  End Function

  ''' <summary>
  ''' Decodes as little-endian UTF-16 and trims NULs at both ends.
  ''' </summary>
  Public Shared Function ToUnicodeString(ByVal value() As Byte) As String
    If value.IsNullOrEmpty Then
      Return String.Empty
    Else
      Dim strWork As String = Encoding.Unicode.GetString(value)

      If String.IsNullOrEmpty(strWork) Then
        Return String.Empty
      Else
        Return strWork.Trim(Convert.ToChar(0))
      End If
    End If
  End Function

  ''' <summary>
  ''' Unlike the overload above, this one neither checks for empty input nor trims NULs.
  ''' </summary>
  Public Shared Function ToUnicodeString(ByVal value() As Byte,
                                         ByVal startIndex As Integer,
                                         ByVal length As Integer) As String
    Return Encoding.Unicode.GetString(value, startIndex, length)
  End Function

  Public Shared Function ToUnicodeStringBE(ByVal value() As Byte) As String
    If value.IsNullOrEmpty Then
      Return String.Empty
    Else
      ' Decodes big-endian UTF-16 without a byte order mark. Invalid bytes become replacement
      ' characters instead of throwing.
      Dim strWork As String = New UnicodeEncoding(bigEndian:=True, byteOrderMark:=False, throwOnInvalidBytes:=False).GetString(value)

      If String.IsNullOrEmpty(strWork) Then
        Return String.Empty
      Else
        Return strWork.Trim(Convert.ToChar(0))
      End If
    End If
  End Function

  ''' <summary>
  ''' Cuts the text at the first NUL, so the bytes for "Hello", NUL, "xyz" give "Hello". This method
  ''' has no empty check.
  ''' </summary>
  Public Shared Function ToUTF8String(ByVal value() As Byte) As String
    Dim strResult As String

    strResult = Encoding.UTF8.GetString(value)
    If strResult.Contains(Convert.ToChar(0)) Then
      Dim intIndex As Integer = strResult.IndexOf(Convert.ToChar(0))
      Return strResult.Substring(0, intIndex)
    Else
      Return strResult
    End If
  End Function

#Region "BigEndian"

  ''' <summary>
  ''' Shifts the running result left eight bits and ORs in the next byte, so {&amp;H12, &amp;H34} at
  ''' offset 0 gives &amp;H1234. The buffer needs two bytes from offset on.
  ''' </summary>
  Public Shared Function ToInt16BigEndian(ByVal buffer() As Byte,
                                          ByVal offset As Integer) As Short
    Dim shtResult As Short = 0

    For i As Integer = 0 To 1
      shtResult = shtResult << 8 Or CType(buffer(offset + i), Short)
    Next

    Return shtResult
  End Function

  Public Shared Function ToUInt16BigEndian(ByVal buffer() As Byte,
                                           ByVal offset As Integer) As UShort
    Dim ushtResult As UShort = 0

    For i As Integer = 0 To 1
      ushtResult = ushtResult << 8 Or CType(buffer(offset + i), UShort)
    Next

    Return ushtResult
  End Function

  ''' <summary>
  ''' Runs the same loop over four bytes. A first byte of &amp;H80 or higher makes the result
  ''' negative.
  ''' </summary>
  Public Shared Function ToInt32BigEndian(ByVal buffer() As Byte,
                                          ByVal offset As Integer) As Integer
    Dim intResult As Integer = 0

    For i As Integer = 0 To 3
      intResult = intResult << 8 Or CType(buffer(offset + i), Integer)
    Next

    Return intResult
  End Function

  Public Shared Function ToUInt32BigEndian(ByVal buffer() As Byte,
                                           ByVal offset As Integer) As UInteger
    Dim uintResult As UInteger = 0

    For i As Integer = 0 To 3
      uintResult = uintResult << 8 Or CType(buffer(offset + i), UInteger)
    Next

    Return uintResult
  End Function

  ''' <summary>
  ''' Eight-byte version, so offset + 7 must be a valid index.
  ''' </summary>
  Public Shared Function ToInt64BigEndian(ByVal buffer() As Byte,
                                          ByVal offset As Integer) As Long
    Dim lngResult As Long = 0

    For i As Integer = 0 To 7
      lngResult = lngResult << 8 Or CType(buffer(offset + i), Long)
    Next

    Return lngResult
  End Function

  Public Shared Function ToUInt64BigEndian(ByVal buffer() As Byte,
                                           ByVal offset As Integer) As ULong
    Dim ulngResult As ULong = 0

    For i As Integer = 0 To 7
      ulngResult = ulngResult << 8 Or CType(buffer(offset + i), ULong)
    Next

    Return ulngResult
  End Function

  Public Shared Function BytesToULongBigEndian(ByVal data() As Byte, ByVal index As Integer) As ULong
    Return ToUInt64BigEndian(data, index)
  End Function

  ''' <summary>
  ''' GetBytes returns the host's byte order, and the in-place reversal turns it into big-endian on
  ''' a little-endian host.
  ''' </summary>
  Public Shared Function ULongToBytesBigEndian(ByVal data As ULong) As Byte()
    Dim arrData() As Byte = System.BitConverter.GetBytes(data)
    SwitchEndian(arrData)
    Return arrData
  End Function

  ''' <summary>
  ''' Reverses the array in place by swapping bytes from both ends toward the middle. An odd-length
  ''' array keeps its middle byte where it is.
  ''' </summary>
  Private Shared Sub SwitchEndian(ByVal value() As Byte)
    Dim intStart As Integer = 0
    Dim intEnd As Integer = value.Length - 1

    While (intStart < intEnd)
      Dim btemp As Byte = value(intStart)
      value(intStart) = value(intEnd)
      value(intEnd) = btemp
      intStart += 1
      intEnd -= 1
    End While
  End Sub

#End Region

#End Region

End Class ' BitConverter
