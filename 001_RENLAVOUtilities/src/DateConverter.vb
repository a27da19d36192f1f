''' <summary>
''' Converts numeric timestamps to and from DateTime. The format strings quote their separators
''' so they stay literal instead of taking the culture's date or time separator.
''' </summary>
Public Class DateConverter
	''' <summary>
	''' K writes Z for Utc values, the local offset for Local values and nothing for Unspecified
	''' ones.
	''' </summary>
	Public Const ISO8601PreciseWithTimeZone As String = "yyyy'-'MM'-'dd HH':'mm':'ss'.'fffffff K"
	Public Const ISO8601Precise As String = "yyyy'-'MM'-'dd HH':'mm':'ss'.'fffffff"
	Public Const ISO8601ExtendedPattern As String = "yyyy'-'MM'-'dd HH':'mm':'ss'.'fff"
	''' <summary>
	''' zzz writes the machine's local offset for a DateTime regardless of its Kind.
	''' </summary>
	Public Const ISO8601WithTimezone As String = "yyyy'-'MM'-'dd HH':'mm':'ss'.'fff zzz"
	Public Const ISO8601Pattern As String = "yyyy'-'MM'-'dd HH':'mm':'ss"
	Public Const ISO8601PatternDateOnly As String = "yyyy'-'MM'-'dd"
	Public Const RoundTripFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ss'.'fffffffK"

	''' <summary>
	''' A time-only VB date literal falls on 0001-01-01, so DateEmpty equals DateTime.MinValue,
	''' which the From methods return for zero or failed input.
	''' </summary>
	Public Const DateEmpty As Date = #12:00:00 AM#
	''' <summary>
	''' This is one second short of the fractional end of DateTime.MaxValue. The FILETIME,
	''' birthdate, Gregorian, Mac, network and Unix upper bounds below are sized so the largest
	''' accepted input lands exactly here.
	''' </summary>
	Public Shared ReadOnly DateMaximum As Date = New Date(9999, 12, 31, 23, 59, 59, DateTimeKind.Unspecified)

#Region "FromBinary"

	' AOL dates (Example field: cdate from AIMcom.xbi)
	Public Shared Function FromAolSeconds(seconds As Integer) As DateTime
		' Zero means no date and yields MinValue rather than 1980-01-01.
		If seconds = 0 OrElse seconds < -62135596800L Then
			Return DateTime.MinValue
		ElseIf seconds > 253402300799L Then
			Return DateMaximum
		End If

		Dim aolEpoch As DateTime = New DateTime(1980, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = aolEpoch.AddSeconds(seconds)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Microsoft Windows BDAY field (PR_BIRTHDAY Property (MAPI))
	Public Shared Function FromBirthdate(ticks As Long) As DateTime
		' Both bounds measure the epoch against the DateTime range. 620403816000000000 ticks
		' run from 0001-01-01 to 1966-12-25 23:20, and 2534975159990000000 run from the epoch
		' to 9999-12-31 23:59:59. Zero means no date and yields MinValue rather than the
		' epoch.
		If ticks = 0 OrElse ticks < -620403816000000000L Then
			Return DateTime.MinValue
		ElseIf ticks > 2534975159990000000L Then
			Return DateMaximum
		End If

		Dim msEpoch As DateTime = New DateTime(1966, 12, 25, 23, 20, 0)
		Dim d As DateTime
		Try
			d = msEpoch.AddTicks(ticks)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' FILETIME structure
	' Documentation: http://msdn.microsoft.com/library/en-us/w32msdn/MsdnF/win/storage/filetime_str_2b2f.htm
	Public Shared Function FromFiletime(ticks As Long) As DateTime
		' This uses the same scheme against 1601: 504911232000000000 ticks back to 0001-01-01
		' and 2650467743990000000 forward to DateMaximum. An accepted input therefore cannot
		' push AddTicks out of range.
		If ticks = 0 OrElse ticks < -504911232000000000L Then
			Return DateTime.MinValue
		ElseIf ticks > 2650467743990000000L Then
			Return DateMaximum
		End If

		Dim fileTimeEpoch As DateTime = New DateTime(1601, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = fileTimeEpoch.AddTicks(ticks)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	''' <summary>
	''' Returns the DateTime for the combined low and high values.
	''' </summary>
	Public Shared Function FromFiletime(lowValue As Integer, highValue As Integer) As DateTime
		Dim high As Long = CLng(highValue)
		Return FromFiletime((high << 32) + (lowValue And &HFFFFFFFFL))
	End Function

	Public Shared Function FromFiletime(lowValue As UInteger, highValue As UInteger) As DateTime
		Dim high As ULong = CULng(highValue)
		Return FromFiletime((high << 32) + lowValue)
	End Function

	Public Shared Function FromFiletime(ticks As ULong) As DateTime
		' Unsigned input needs no lower bound. After the upper check the value is below
		' Long.MaxValue, so CLng cannot overflow.
		If ticks = 0 Then
			Return DateTime.MinValue
		ElseIf ticks > 2650467743990000000L Then
			Return DateMaximum
		End If

		Dim fileTimeEpoch As DateTime = New DateTime(1601, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = fileTimeEpoch.AddTicks(CLng(ticks))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Google Chrome/Chromium
	' See NOTES.txt
	Public Shared Function FromGoogleTime(value As Long) As DateTime
		' These are the FILETIME bounds divided by 10, so after the range check value * 10
		' fits in a Long and stays within FromFiletime's own bounds.
		If value = 0 OrElse value < -50491123200000000L Then
			Return DateTime.MinValue
		ElseIf value > 265046774399000000L Then
			Return DateMaximum
		End If

		Try
			Return FromFiletime(value * 10L)
		Catch ex As OverflowException
			Return DateTime.MinValue
		End Try
	End Function

	Public Shared Function FromGoogleTime(value As ULong) As DateTime
		If value = 0 Then
			Return DateTime.MinValue
		ElseIf value > 265046774399000000L Then
			Return DateMaximum
		End If

		Try
			Return FromFiletime(CLng(value * 10))
		Catch ex As OverflowException
			Return DateTime.MinValue
		End Try
	End Function

	''' <summary>
	''' Coverts the Google time value in seconds to value in microseconds and then to DateTime.
	''' </summary>
	''' <param name="value">Google time value in seconds.</param>
	''' <returns>DateTime from google time value.</returns>
	Public Shared Function FromGoogleTimeSeconds(value As Long) As DateTime
		Dim microSeconds As Long
		Try
			' Seconds are scaled to microseconds before the range checks in FromGoogleTime. A
			' product outside the Long range raises OverflowException here and yields
			' MinValue.
			microSeconds = value * 1000000L
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return FromGoogleTime(microSeconds)
	End Function

	''' <summary>
	''' Coverts the Google time value in seconds to value in microseconds and then to DateTime.
	''' </summary>
	''' <param name="value">Google time value in seconds.</param>
	''' <returns>DateTime from google time value.</returns>
	Public Shared Function FromGoogleTimeSeconds(value As ULong) As DateTime
		Dim microSeconds As ULong
		Try
			microSeconds = value * 1000000UL
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return FromGoogleTime(microSeconds)
	End Function

	''' <summary>
	''' Coverts the Google time value in milli-seconds to value in microseconds and then to DateTime.
	''' </summary>
	''' <param name="value">Google time value in milli-seconds.</param>
	''' <returns>DateTime from google time value.</returns>
	Public Shared Function FromGoogleTimeMilliseconds(value As Long) As DateTime
		Dim microSeconds As Long
		Try
			microSeconds = value * 1000L
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return FromGoogleTime(microSeconds)
	End Function

	''' <summary>
	''' Coverts the Google time value in milli-seconds to value in microseconds and then to DateTime.
	''' </summary>
	''' <param name="value">Google time value in milli-seconds.</param>
	''' <returns>DateTime from google time value.</returns>
	Public Shared Function FromGoogleTimeMilliseconds(value As ULong) As DateTime
		Dim microSeconds As ULong
		Try
			microSeconds = value * 1000UL
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return FromGoogleTime(microSeconds)
	End Function

	''' <summary>
	''' Converts a Google time microsecond value to its intended (Windows) DateTime value.
	''' </summary>
	''' <param name="value">A timestamp in microseconds.</param>
	''' <returns>DateTime.</returns>
	Public Shared Function FromGoogleTimeMicroseconds(value As Long) As DateTime
		' Windows epoch (1601-01-01 00:00:00) time base
		Dim windowsTimeEpoch = New DateTime(1601, 1, 1, 0, 0, 0)

		' Unlike FromGoogleTime, zero is not treated as empty and yields 1601-01-01. There is
		' no clamp either: a result outside the DateTime range yields MinValue, not
		' DateMaximum.
		Try
			Return windowsTimeEpoch.AddTicks(value * 10L)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
	End Function


	' Windows GregorianCalendarEpoch (?)
	Public Shared Function FromGregorianTime(value As Long) As DateTime
		' The bounds are measured against 1582-10-15: 499163040000000000 ticks back to
		' 0001-01-01 and 2656215935990000000 forward to DateMaximum.
		If value = 0 OrElse value < -499163040000000000L Then
			Return DateTime.MinValue
		ElseIf value > 2656215935990000000L Then
			Return DateMaximum
		End If

		Dim gregorianCalendarEpoch As DateTime = New DateTime(1582, 10, 15, 0, 0, 0)
		Dim d As DateTime
		Try
			d = gregorianCalendarEpoch.AddTicks(value)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	Public Shared Function FromGregorianTime(value As ULong) As DateTime
		If value = 0 Then
			Return DateTime.MinValue
		ElseIf value > 2656215935990000000L Then
			Return DateMaximum
		End If

		Dim gregorianCalendarEpoch As DateTime = New DateTime(1582, 10, 15, 0, 0, 0)
		Dim d As DateTime
		Try
			d = gregorianCalendarEpoch.AddTicks(CLng(value))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Classic Mac OS / HFS+
	Public Shared Function FromMacAbsolute(seconds As Double) As DateTime
		' 63113904000 seconds separate 0001-01-01 from 2001-01-01, and 252423993599 reaches
		' 9999-12-31 23:59:59.
		If seconds = 0 OrElse seconds < -63113904000.0R Then
			Return DateTime.MinValue
		ElseIf seconds > 252423993599.0R Then
			Return DateMaximum
		End If

		Dim macAbsoluteTimeEpoch As DateTime = New DateTime(2001, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = macAbsoluteTimeEpoch.AddSeconds(seconds)
		Catch ex As Exception
			d = DateTime.MinValue
		End Try
		Return d
	End Function

	' Classic Mac OS (HFS)
	Public Shared Function FromMacOS(seconds As Long) As DateTime
		' 60052752000 seconds separate 0001-01-01 from 1904-01-01, and 255485145599 reaches
		' DateMaximum.
		If seconds = 0 OrElse seconds < -60052752000L Then
			Return DateTime.MinValue
		ElseIf seconds > 255485145599L Then
			Return DateMaximum
		End If

		Dim macTimeEpoch As DateTime = New DateTime(1904, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = macTimeEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	Public Shared Function FromMacOS(seconds As ULong) As DateTime
		If seconds = 0 Then
			Return DateTime.MinValue
		ElseIf seconds > 255485145599L Then
			Return DateMaximum
		End If

		Dim macTimeEpoch As DateTime = New DateTime(1904, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = macTimeEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	Public Shared Function FromMacOS(seconds As Double) As DateTime
		If seconds = 0 OrElse seconds < -60052752000.0R Then
			Return DateTime.MinValue
		ElseIf seconds > 255485145599.0R Then
			Return DateMaximum
		End If

		Dim macTimeEpoch As DateTime = New DateTime(1904, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = macTimeEpoch.AddSeconds(seconds)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Module Files
	Public Shared Function FromModuleDate(value As UShort) As DateTime
		' Zero gives MinValue, not 2000-01-01, so 2000-01-01 passed through ToModuleDate does
		' not come back unchanged.
		If value = 0 Then
			Return DateTime.MinValue
		End If

		Dim moduleDateEpoch As DateTime = New DateTime(2000, 1, 1)
		Dim d As DateTime
		Try
			' A UShort allows at most 65535 days, about 179 years past 2000, so the result
			' stays in range.
			d = moduleDateEpoch.AddDays(CDbl(value))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' MS-DOS date and time
	' Documentation: Libgroove dosdatetime.c
	Public Shared Function FromMsDos(value As UInteger) As DateTime
		If value = 0UL Then
			Return DateTime.MinValue
		End If

		' The date occupies the high 16 bits (7-bit year from 1980, 4-bit month, 5-bit day)
		' and the time the low 16 bits (5-bit hour, 6-bit minute, 5-bit seconds/2). For
		' example, &H4A6E53CA gives 2017-03-14 10:30:20.
		Dim year As Integer
		Dim [month], [day], [hour], [minute], [second] As Integer
		Dim d As DateTime = DateTime.MinValue

		' Extract values.
		year = CInt(((value And &HFE000000UI) >> 25) + 1980)
		[month] = CInt((value And &H1E00000UI) >> 21)
		[day] = CInt((value And &H1F0000UI) >> 16)
		[hour] = CInt((value And &HF800UI) >> 11)
		[minute] = CInt((value And &H7E0UI) >> 5)
		' Seconds are stored halved, so only even seconds occur. A stored 30 or 31 becomes 60
		' or 62 and is rejected by IsRealDate.
		[second] = CInt((value And &H1FUI) * 2)

		' Fields that do not form a real date give MinValue instead of letting the DateTime
		' constructor throw.
		If IsRealDate(year, [month], [day], [hour], [minute], [second]) Then
			d = New DateTime(year, [month], [day], [hour], [minute], [second])
		End If
		Return d
	End Function

	''' <summary>
	''' Returns a DateTime from the specified number of seconds since 1/1/1900.
	''' </summary>
	''' <param name="seconds">The seconds to convert.</param>
	Public Shared Function FromNetworkTime(seconds As UInteger) As DateTime
		If seconds = 0 Then
			Return DateTime.MinValue
		ElseIf seconds > 255611289599L Then
			Return DateMaximum
		End If

		Dim networkTimeEpoch As New DateTime(1900, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = networkTimeEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try

		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixSeconds(seconds As Integer) As DateTime
		' 62135596800 is the number of seconds from 0001-01-01 to 1970-01-01, and 253402300799
		' the number from 1970 to 9999-12-31 23:59:59. The micro-, milli- and minute versions
		' scale these by 1000000, 1000 and 1/60.
		If seconds = 0 OrElse seconds < -62135596800L Then
			Return DateTime.MinValue
		ElseIf seconds > 253402300799L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixSeconds(seconds As UInteger) As DateTime
		If seconds = 0 Then
			Return DateTime.MinValue
		ElseIf seconds > 253402300799L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' WinNT SYSTEMTIME structure
	' Not Implemented; Same structure as OLE time and DOS date/time

	' Unix/POSIX time
	Public Shared Function FromUnixSeconds(seconds As Long) As DateTime
		If seconds = 0 OrElse seconds < -62135596800L Then
			Return DateTime.MinValue
		ElseIf seconds > 253402300799L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixSeconds(seconds As ULong) As DateTime
		If seconds = 0 Then
			Return DateTime.MinValue
		ElseIf seconds > 253402300799L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddSeconds(CDbl(seconds))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	Public Shared Function FromUnixSeconds(seconds As Double) As DateTime
		If seconds = 0.0R OrElse seconds < -62135596800.0R Then
			Return DateTime.MinValue
		ElseIf seconds > 253402300799.0R Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddSeconds(seconds)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixMicroSeconds(value As Long) As DateTime
		If value = 0 OrElse value < -62135596800000000L Then
			Return DateTime.MinValue
		ElseIf value > 253402300799000000L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Try
			Dim ticks = value * TICKS_PER_MICROSECOND
			Return unixEpoch.AddTicks(ticks)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
	End Function

	Public Shared Function FromUnixMilliseconds(value As Long) As DateTime
		If value = 0 OrElse value < -62135596800000L Then
			Return DateTime.MinValue
		ElseIf value > 253402300799000L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddMilliseconds(CDbl(value))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	Public Shared Function FromUnixMilliseconds(value As Double) As DateTime
		If value = 0.0R OrElse value < -62135596800000.0R Then
			Return DateTime.MinValue
		ElseIf value > 253402300799000.0R Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddMilliseconds(value)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixMinutes(minutes As Long) As DateTime
		' The upper bound is 253402300799 / 60 truncated, so the largest accepted value gives
		' 9999-12-31 23:59:00.
		If minutes = 0 OrElse minutes < -1035593280L Then
			Return DateTime.MinValue
		ElseIf minutes > 4223371679L Then
			Return DateMaximum
		End If

		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddMinutes(CDbl(minutes))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixDays(days As Integer) As DateTime
		' There is no zero check and no clamp here. Zero gives 1970-01-01, and a result
		' outside the DateTime range makes AddDays throw, which yields MinValue.
		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddDays(CDbl(days))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Unix/POSIX time
	Public Shared Function FromUnixDays(days As Long) As DateTime
		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddDays(CDbl(days))
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	Public Shared Function FromUnixDays(days As Double) As DateTime
		Dim unixEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0)
		Dim d As DateTime
		Try
			d = unixEpoch.AddDays(days)
		Catch ex As Exception
			Return DateTime.MinValue
		End Try
		Return d
	End Function

	' Microsoft Windows "Windows DOS Starter" In BigEndian format
	Public Shared Function FromWinDos(value As UInteger) As DateTime
		If value = 0UL Then
			Return DateTime.MinValue
		End If

		' These are the same fields as FromMsDos with the halves swapped: the date sits in the
		' low 16 bits and the time in the high 16 bits. For example, &H53CA4A6E gives
		' 2017-03-14 10:30:20.
		Dim year As Integer
		Dim [month], [day], [hour], [minute], [second] As Integer
		Dim d As DateTime = DateTime.MinValue

		' Extract values.
		year = CInt(((value And &HFE00UI) >> 9) + 1980)
		[month] = CInt((value And &H1E0UI) >> 5)
		[day] = CInt(value And &H1FUI)
		[hour] = CInt((value And &HF8000000UI) >> 27)
		[minute] = CInt((value And &H7E00000UI) >> 21)
		[second] = CInt(((value And &H1F0000UI) >> 16) * 2)

		If IsRealDate(year, [month], [day], [hour], [minute], [second]) Then
			d = New DateTime(year, [month], [day], [hour], [minute], [second])
		End If
		Return d
	End Function

	''' <summary>
	''' Gets a buffer of bytes and converts it to DateTime value by using the little-endian architecture.
	''' </summary>
	''' <param name="value">The value for which the DateTime needs to be determined.</param>
	''' <returns>DateTime</returns>
	Public Shared Function FromWinDosBE(value As UInteger) As DateTime
		' GetBytes follows machine byte order. On a little-endian machine the reorder swaps
		' the two bytes within each 16-bit half before the FromWinDos layout is applied, so
		' &HAABBCCDD becomes &HBBAADDCC.
		Dim buffer = System.BitConverter.GetBytes(value)
		Return FromWinDos(System.BitConverter.ToUInt32(New Byte() {buffer(1), buffer(0), buffer(3), buffer(2)}, 0))
	End Function
#End Region

#Region "ToBinary"

	' Microsoft Windows BDAY field (PR_BIRTHDAY Property (MAPI))
	Public Shared Function ToBirthdate(value As Date) As Long
		Dim birthdateEpoch As Date = New Date(1966, 12, 25, 23, 20, 0)

		' Calculate elapsed ticks between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			' DateTime subtraction ignores Kind, so the result counts from the epoch in
			' whatever clock the value carries. A UTC value and a local value with the same
			' reading give the same number.
			cashIn = value - birthdateEpoch
			cashOut = cashIn.Ticks
		Catch ex As Exception
			Return cashOut
		End Try

		' Return ticks.
		Return cashOut
	End Function

	' FILETIME structure
	' Documentation: http://msdn.microsoft.com/library/en-us/w32msdn/MsdnF/win/storage/filetime_str_2b2f.htm
	Public Shared Function ToFiletime(value As Date) As Long
		Dim base As Date = New Date(1601, 1, 1, 0, 0, 0)

		' Calculate elapsed ticks between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - base
			cashOut = cashIn.Ticks
		Catch ex As Exception
			Return cashOut
		End Try

		' Return ticks.
		Return cashOut
	End Function

	' Google Chrome/Chromium
	' See NOTES.txt
	Public Shared Function ToGoogleTime(value As Date) As Long
		Dim cashOut As Long = 0

		' Convert filetime to Google time.
		Try
			cashOut = ToFiletime(value) \ TICKS_PER_MICROSECOND
		Catch ex As Exception
			Return cashOut
		End Try

		Return cashOut
	End Function

	' Windows GregorianCalendarEpoch (?)
	Public Shared Function ToGregorianTime(value As Date) As Long
		Dim [base] As Date = New Date(1582, 10, 15, 0, 0, 0)

		' Calculate elapsed ticks between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - [base]
			cashOut = cashIn.Ticks
		Catch ex As Exception
			Return cashOut
		End Try

		' Return ticks.
		Return cashOut
	End Function

	' Classic Mac OS / HFS+
	Public Shared Function ToMacAbsolute(value As Date) As Long
		Dim base As Date = New Date(2001, 1, 1, 0, 0, 0)

		' Calculate elapsed time in seconds between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - base
			cashOut = CLng(cashIn.TotalSeconds)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return seconds.
		Return cashOut
	End Function

	' Classic Mac OS (HFS)
	Public Shared Function ToMacOS(value As Date) As Long
		Dim base As Date = New Date(1904, 1, 1, 0, 0, 0)

		' Calculate elapsed time in seconds between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - base
			cashOut = CLng(cashIn.TotalSeconds)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return seconds.
		Return cashOut
	End Function

	' Module Files
	Public Shared Function ToModuleDate(value As Date) As UShort
		Dim moduleDateEpoch As Date = New Date(2000, 1, 1)

		' Calculate elapsed time in days between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As UShort
		Try
			cashIn = value - moduleDateEpoch
			' CUShort rounds to the nearest day, so 2000-01-01 13:00 gives 1. It throws when
			' the rounded day count falls outside 0 to 65535, and the catch then returns 0.
			cashOut = CUShort(cashIn.TotalDays)
		Catch ex As Exception
			Return cashOut
		End Try
		Return cashOut
	End Function

	''' <summary>
	''' Returns the number of seconds since 1/1/1900 for the specified DateTime.
	''' </summary>
	Public Shared Function ToNetworkTime(value As Date) As Long
		Dim networkTimeEpoch As New Date(1900, 1, 1, 0, 0, 0)

		' Calculate elapsed time in seconds between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - networkTimeEpoch
			cashOut = CLng(cashIn.TotalSeconds)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return seconds.
		Return cashOut
	End Function

	' Unix/POSIX time
	Public Shared Function ToUnixDays(value As Date) As Long
		Dim unixEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)

		' Calculate elapsed time in days between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - unixEpoch
			cashOut = CLng(cashIn.TotalDays)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return days.
		Return cashOut
	End Function

	''' <summary>
	''' Returns the number of hours since the unix epoch.
	''' </summary>
	Public Shared Function ToUnixHours(value As Date) As Long
		Dim unixEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)

		' Calculate elapsed time in hours between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - unixEpoch
			cashOut = CLng(cashIn.TotalHours)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return hours.
		Return cashOut
	End Function

	''' <summary>
	''' Returns the number of microseconds from the unix epoch.
	''' </summary>
	''' <remarks>One millisecond is 1000 microseconds.</remarks>
	Public Shared Function ToUnixMicroSeconds(value As Date) As Long
		Dim unixEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)

		' Calculate elapsed time in microseconds between timestamp and base time.
		Dim cashIn = New TimeSpan()
		Dim cashOut As Long = 0L
		Dim tempOut As Long = 0L
		Try
			cashIn = value - unixEpoch
			tempOut = cashIn.Ticks
			If tempOut <> 0 Then
				' Integer division truncates toward zero, so 15 ticks gives 1 microsecond and
				' -15 ticks gives -1. ToGoogleTime truncates the same way.
				cashOut = tempOut \ TICKS_PER_MICROSECOND
			End If
		Catch ex As Exception
			Return cashOut
		End Try

		' Return microseconds.
		Return cashOut
	End Function

	''' <summary>
	''' Returns the number of milliseconds since the unix epoch.
	''' </summary>
	''' <remarks>One millisecond is 1000 microseconds.</remarks>
	Public Shared Function ToUnixMilliSeconds(value As Date) As Long
		Dim unixEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)

		' Calculate elapsed time in milliseconds between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - unixEpoch
			cashOut = CLng(cashIn.TotalMilliseconds)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return milliseconds.
		Return cashOut
	End Function

	' Unix/POSIX time
	Public Shared Function ToUnixMinutes(value As Date) As Long
		Dim unixEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)

		' Calculate elapsed time in minutes between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - unixEpoch
			cashOut = CLng(cashIn.TotalMinutes)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return minutes.
		Return cashOut
	End Function

	''' <summary>
	''' Converts the supplied value to number of seconds from Unix epoch time.
	''' </summary>
	''' <param name="value">The value that need to be converted.</param>
	''' <returns>The number of seconds that values have from Unix epoch.</returns>
	Public Shared Function ToUnixSeconds(value As Date) As Long
		Dim unixEpoch As Date = New Date(1970, 1, 1, 0, 0, 0)

		' Calculate elapsed time in seconds between timestamp and base time.
		Dim cashIn As TimeSpan
		Dim cashOut As Long = 0
		Try
			cashIn = value - unixEpoch
			' CLng rounds to the nearest value with ties to even, so 1.5 seconds gives 2 and
			' 2.5 seconds also gives 2. The hour, minute, day and millisecond versions round
			' the same way; 1970-01-01 12:00 gives 0 days.
			cashOut = CLng(cashIn.TotalSeconds)
		Catch ex As Exception
			Return cashOut
		End Try

		' Return seconds.
		Return cashOut
	End Function

#End Region

#Region "Helper"

	''' <summary>
	''' One DateTime tick is 100 nanoseconds.
	''' </summary>
	Private Const TICKS_PER_MICROSECOND As Integer = 10

	Private Shared Function IsRealDate(year As Integer, [month] As Integer, [day] As Integer, [hour] As Integer, [minute] As Integer, [second] As Integer) As Boolean
		' Month is checked first because DaysInMonth throws for a month outside 1 to 12. Year
		' is not checked, since the DOS callers only produce 1980 to 2107.
		If [month] < 1 OrElse [month] > 12 Then
			Return False
		End If
		If [day] < 1 OrElse [day] > DateTime.DaysInMonth(year, [month]) Then
			Return False
		End If
		If [hour] < 0 OrElse [hour] > 23 Then
			Return False
		End If
		If [minute] < 0 OrElse [minute] > 59 Then
			Return False
		End If
		If [second] < 0 OrElse [second] > 59 Then
			Return False
		End If

		Return True
	End Function

#End Region

End Class
