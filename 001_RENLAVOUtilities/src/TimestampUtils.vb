''' <summary>
''' Guesses the unit and epoch of a raw timestamp purely from its magnitude, using fixed inclusive
''' numeric thresholds and no other input. GetTickResolution and GetUnixResolution sort a value into
''' a TimestampResolution by rising upper bounds. The IdentifyAlgorithm overloads match a value
''' against seven disjoint ranges and fall back to Unknown. All methods are shared, hold no state
''' and may be called in any order.
''' </summary>
Public Class TimestampUtils
    Public Shared Function GetTickResolution(ByVal value As Int64) As TimestampResolution
        ' Any value with at most 17 digits, including zero and negatives, counts as GoogleTime;
        ' e.g. 131000000000000000 has 18 digits and returns Filetime.
        If value <= 99999999999999999 Then
            Return TimestampResolution.GoogleTime
        Else
            Return TimestampResolution.Filetime
        End If
    End Function

    Public Shared Function GetUnixResolution(ByVal value As Int64) As TimestampResolution
        ' Thresholds are tested in rising order, so the first bound that holds wins: 1700000000
        ' gives Seconds, 1700000000000 gives Milliseconds, 1700000000000000 gives Microseconds,
        ' and negatives give Seconds.
        If value <= 253402300799 Then
            Return TimestampResolution.Seconds
        ElseIf value <= 140737488355327 Then
            Return TimestampResolution.Milliseconds
        Else
            Return TimestampResolution.Microseconds
        End If
    End Function

    Public Shared Function GetUnixResolution(ByVal value As Double) As TimestampResolution
        ' Same thresholds as the Int64 overload; a NaN fails both comparisons and so returns
        ' Microseconds.
        If value <= 253402300799 Then
            Return TimestampResolution.Seconds
        ElseIf value <= 140737488355327 Then
            Return TimestampResolution.Milliseconds
        Else
            Return TimestampResolution.Microseconds
        End If
    End Function

    Public Shared Function IdentifyAlgorithm(ByVal value As Nullable(Of Decimal)) As TimestampAlgorithm
        If value.HasValue() = False Then Return TimestampAlgorithm.Unknown
        Dim candidate As Nullable(Of Decimal) = value
        ' Each millisecond and microsecond range is the matching seconds range times 1000 and
        ' 1000000, and the WindowsFiletime range is ten times the ChromiumTimeMicroseconds one, so
        ' no two ranges overlap; bounds are inclusive, fractional values inside a range still
        ' match, and gaps such as 5000000000 return Unknown.
        If candidate >= 946684800 AndAlso candidate <= 4133894400 Then Return TimestampAlgorithm.UnixSeconds
        If candidate >= 12591158400 AndAlso candidate <= 15778368000 Then Return TimestampAlgorithm.ChromiumTimeSeconds
        If candidate >= 946684800000 AndAlso candidate <= 4133894400000 Then Return TimestampAlgorithm.UnixMilliseconds
        If candidate >= 12591158400000 AndAlso candidate <= 15778368000000 Then Return TimestampAlgorithm.ChromiumTimeMilliseconds
        If candidate >= 946684800000000 AndAlso candidate <= 4133894400000000 Then Return TimestampAlgorithm.UnixMicroseconds
        If candidate >= 12591158400000000 AndAlso candidate <= 15778368000000000 Then Return TimestampAlgorithm.ChromiumTimeMicroseconds
        If candidate >= 125911584000000000 AndAlso candidate <= 157783680000000000 Then Return TimestampAlgorithm.WindowsFiletime
        Return TimestampAlgorithm.Unknown
    End Function

    Public Shared Function IdentifyAlgorithm(ByVal value As Long) As TimestampAlgorithm
        ' Uses the same inclusive ranges as the Decimal overload; e.g. 1500000000000 lies in the
        ' third range and returns UnixMilliseconds.
        Select Case value
            Case 946684800 To 4133894400
                Return TimestampAlgorithm.UnixSeconds
            Case 12591158400 To 15778368000
                Return TimestampAlgorithm.ChromiumTimeSeconds
            Case 946684800000 To 4133894400000
                Return TimestampAlgorithm.UnixMilliseconds
            Case 12591158400000 To 15778368000000
                Return TimestampAlgorithm.ChromiumTimeMilliseconds
            Case 946684800000000 To 4133894400000000
                Return TimestampAlgorithm.UnixMicroseconds
            Case 12591158400000000 To 15778368000000000
                Return TimestampAlgorithm.ChromiumTimeMicroseconds
            Case 125911584000000000 To 157783680000000000
                Return TimestampAlgorithm.WindowsFiletime
            Case Else
                Return TimestampAlgorithm.Unknown
        End Select
    End Function
End Class

''' <summary>
''' The unit of a raw timestamp, as told by <see cref="TimestampUtils"/> from its magnitude.
''' </summary>
Public Enum TimestampResolution
    Seconds
    Milliseconds
    Microseconds
    GoogleTime
    Filetime
End Enum

''' <summary>
''' The epoch and unit of a raw timestamp, as told by <see cref="TimestampUtils.IdentifyAlgorithm"/>.
''' </summary>
Public Enum TimestampAlgorithm
    ''' <summary>
    ''' Unknown is the first member, so it is the default value of a TimestampAlgorithm variable.
    ''' </summary>
    Unknown
    UnixSeconds
    UnixMilliseconds
    UnixMicroseconds
    ChromiumTimeSeconds
    ChromiumTimeMilliseconds
    ChromiumTimeMicroseconds
    WindowsFiletime
End Enum
