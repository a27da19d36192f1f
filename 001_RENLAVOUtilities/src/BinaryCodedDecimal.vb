' Converts integers to and from packed binary-coded decimal, one decimal digit per nibble, in
' two-digit byte and four-digit Short forms, optionally nibble-swapped. The time-zone pair reuses
' the byte form: a quarter-hour count in BCD, bit 7 as sign, 0xFF meaning no offset.
Imports RENLAVO.Utilities.Extensions

Public Class BinaryCodedDecimal
    Public Shared Function GetValue(value As Byte, swapNibble As Boolean) As Integer
        If swapNibble Then
            value = BitConverter.SwapNibbles(value)
        End If

        ' Units come from the low nibble and tens from the high nibble divided by 16, so 0x36
        ' gives 6 + 3*10 = 36. Nibbles above 9 are not rejected.
        Return CInt(CDbl(value And &HF) + CDbl(value And &HF0) / 16 * 10)
    End Function

    Public Shared Function SetValue(value As Integer, swapNibble As Boolean) As Byte
        ' 36 becomes 3*16 + 6 = 0x36, and 160 or more overflows CByte.
        Dim returnValue As Byte = CByte(((value \ 10) * 16) + (value Mod 10))
        If swapNibble Then
            returnValue = BitConverter.SwapNibbles(returnValue)
        End If

        Return returnValue
    End Function

    Public Shared Function SetValue(value As Integer) As Short
        ' 1234 becomes 0x1234, and from 8000 up CShort overflows.
        Return CShort(((value \ 1000) * 4096) + ((value \ 100 Mod 10) * 256) + ((value \ 10 Mod 10) * 16) +
                      (value Mod 10))
    End Function

    Public Shared Function GetValue(value As Short) As Integer
        Return CInt((CDbl(value And &HF) + CDbl(value And &HF0) / 16 * 10) + CDbl(value And &HF00) / 256 * 100 +
                   CDbl(value And &HF000) / 4096 * 1000)
    End Function

    Public Shared Function GetTimeZoneOffset(value As Byte, swapNibble As Boolean) As TimeSpan
        If value = &HFF Then
            Return New TimeSpan(0, 0, 0)
        End If

        If swapNibble Then
            value = BitConverter.SwapNibbles(value)
        End If

        ' 0x82 gives 2 quarter hours, so -30 minutes, and 0x36 gives +540 minutes.
        Dim offset As Integer = BinaryCodedDecimal.GetValue(CByte(value And &H7F), False)
        Dim returnValue As Integer = 15 * offset
        If (value And &H80) = &H80 Then
            returnValue = -returnValue
        End If

        Return New TimeSpan(0, returnValue, 0)
    End Function

    Public Shared Function SetTomeZoneOffset(value As Date, info As TimeZoneInfo, reverseNibble As Boolean) As Byte
        If info.Id = "Not Set" Then
            Return &HFF
        End If

        Dim ts As TimeSpan = info.GetUtcOffset(value)
        ' Integer division drops any remainder below 15 minutes; for example, +9:00 is 540
        ' minutes, which gives 36, becomes 0x36 and is returned as 0x63 when reverseNibble is set.
        Dim offset As Integer = CInt(ts.TotalMinutes) \ 15
        Dim negative As Boolean = (offset < 0)

        If negative Then
            offset = -offset
        End If

        Dim returnValue As Byte = SetValue(offset, False)
        If negative Then
            returnValue = CByte(returnValue Or &H80)
        End If

        ' The swap comes after the sign bit is set, so -30 minutes gives 0x82, stored as 0x28.
        Return If(reverseNibble, BitConverter.SwapNibbles(returnValue), returnValue)
    End Function
End Class
