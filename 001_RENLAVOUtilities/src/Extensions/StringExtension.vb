Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

Imports IO = System.IO

Namespace Extensions

    ''' <summary>
    ''' A collection of utility functions and extensions for the <see cref="System.String"/> class.
    ''' </summary>
    Public Module StringExtension

        ''' <summary>
        ''' Each unit label is read once, when the module is first used; these methods never read
        ''' them again.
        ''' </summary>
        Private ReadOnly CompactDay As String = UnitStrings.LocalizedText01()
        Private ReadOnly CompactDays As String = UnitStrings.LocalizedText02()
        Private ReadOnly DaysText As String = UnitStrings.LocalizedText03()
        Private ReadOnly HoursText As String = UnitStrings.LocalizedText04()
        Private ReadOnly MinutesText As String = UnitStrings.LocalizedText05()
        Private ReadOnly SecondsText As String = UnitStrings.LocalizedText06()
        Private ReadOnly GigabytesText As String = UnitStrings.LocalizedText07()
        Private ReadOnly CompactHour As String = UnitStrings.LocalizedText08()
        Private ReadOnly CompactHours As String = UnitStrings.LocalizedText09()
        Private ReadOnly KilobytesText As String = UnitStrings.LocalizedText10()
        Private ReadOnly MegabytesText As String = UnitStrings.LocalizedText11()
        Private ReadOnly CompactMinute As String = UnitStrings.LocalizedText12()
        Private ReadOnly CompactMinutes As String = UnitStrings.LocalizedText13()
        Private ReadOnly PetabytesText As String = UnitStrings.LocalizedText14()
        Private ReadOnly CompactSecond As String = UnitStrings.LocalizedText15()
        Private ReadOnly CompactSeconds As String = UnitStrings.LocalizedText16()
        Private ReadOnly TerabytesText As String = UnitStrings.LocalizedText17()

        ''' <summary>
        ''' Represents an array of <see cref="System.Char"/> values.
        ''' </summary>
        Private invalidChars As Char() = (From i In Enumerable.Range(0, 32)
                                          Where (i >= 0 AndAlso i <= 8) OrElse
                                                (13 < i AndAlso i <= 26) OrElse
                                                (27 < i AndAlso i < 32)
                                          Select Convert.ToChar(i)).ToArray()

        ''' <summary>
        ''' Returns the unicode <see cref="System.Char"/> unprintable characters
        ''' </summary>
        ''' <returns>An array of <see cref="System.Char"/> values or an empty array if there are none.</returns>
        Private Function GetNonPrintableChars() As Char()
            ' The set holds codes 0-8, 14-26 and 28-31, so tab, line feed, vertical tab, form
            ' feed, carriage return (9-13) and escape (27) count as printable. The shared array
            ' itself is returned, so callers must not modify it.
            Return invalidChars
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="System.String"/> contains the specified value,
        ''' using the specified comparison rules.
        ''' </summary>
        ''' <param name="source">A <see cref="System.String"/> to check.</param>
        ''' <param name="value">A <see cref="System.String"/> to seek.</param>
        ''' <param name="comparisonType">One of the enumeration values that specifies the rules for the search.</param>
        ''' <returns><c>True</c> if <paramref name="value"/> occurs within the <paramref name="source"/> instance;
        ''' otherwise <c>False</c>.
        ''' </returns>
        <System.Runtime.CompilerServices.Extension>
        Public Function Contains(source As String, value As String, comparisonType As StringComparison) As Boolean
            ' An empty value is found at index 0, so it always returns True; a Nothing value
            ' throws from IndexOf.
            Return source.IndexOf(value, comparisonType) <> -1
        End Function

        ''' <summary>
        ''' Determines whether the specified <see cref="System.String"/> value contains only hexadecimal digits.
        ''' </summary>
        ''' <param name="inValue">
        ''' The <see cref="System.String"/> value to evaluate.
        ''' </param>
        ''' <returns>
        ''' <c>True</c> if the specified <see cref="System.String"/> value contains only hexadecimal characters; otherwise <c>False</c>.
        ''' </returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsHexDigits(inValue As String) As Boolean
            ' An empty or Nothing string is not treated as hex, so at least one character is
            ' required.
            If String.IsNullOrEmpty(inValue) Then
                Return False
            Else
                ' Every character must pass; "1aF" returns True and "1g" returns False.
                For Each ch As Char In inValue
                    If Not IsHexDigit(ch) Then
                        Return False
                    End If
                Next
                Return True
            End If
        End Function

        ''' <summary>
        ''' Determines if a string contains any invalid path characters
        ''' </summary>
        ''' <param name="inValue">The string to be evaluated</param>
        ''' <param name="outValue">An output string with any invalid characters truncated</param>
        ''' <returns>True if any invalid characters were found; otherwise False</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsInvalidPathChars(inValue As String, ByRef outValue As String) As Boolean
            ' For empty or Nothing input outValue is left unchanged.
            If String.IsNullOrEmpty(inValue) Then
                Return False
            Else
                ' The output keeps only the text before the first invalid character, so "ab|c"
                ' gives "ab".
                Dim index As Integer = inValue.IndexOfAny(IO.Path.GetInvalidPathChars())
                If index >= 0 Then
                    outValue = inValue.Substring(0, index)
                    Return True
                Else
                    outValue = inValue
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Determines if a string contains any Uri invalid characters
        ''' NOTE: All spaces are treated as invalid characters
        ''' </summary>
        ''' <param name="inValue">The string to be evaluated</param>
        ''' <param name="outValue">An output string with any invalid characters truncated</param>
        ''' <returns>True if any invalid characters were found; otherwise False</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsInvalidUriChars(inValue As String, ByRef outValue As String) As Boolean
            If String.IsNullOrEmpty(inValue) Then
                Return False
            Else
                ' outValue starts as the whole input so it holds the full text when nothing
                ' invalid is found.
                outValue = inValue

                Dim ch As Char
                Dim index As Integer
                Dim pos As Integer

                ' Only printable ASCII 33 to 126 passes: space and other separators, control
                ' characters and anything above 126 stop the scan.
                For index = 0 To inValue.Length - 1

                    ' Get the next character from the value string.
                    ch = inValue.Chars(index)

                    ' Test the character to see if it is a control character,
                    ' a separator character or a character with a value less than 32 or
                    ' with a value greater than 126.
                    If Char.IsControl(ch) OrElse Char.IsSeparator(ch) OrElse Convert.ToInt32(ch) > 126 Then
                        outValue = inValue.Substring(0, pos)
                        Return True
                    End If

                    ' pos always equals index here, so the output ends just before the offending
                    ' character: "ab c" gives "ab".
                    pos += 1

                Next index

                Return False

            End If
        End Function

        ''' <summary>
        ''' Determines if a string contains any Uri invalid characters
        ''' Whitespace can be contained in the string
        ''' without causing the ContainsInvalidUriChars function
        ''' to return True
        ''' </summary>
        ''' <param name="inValue">The string to be evaluated</param>
        ''' <param name="allowWhiteSpace">True to allow spaces to be included as invalid
        ''' characters, otherwise False.
        ''' </param>
        ''' <param name="outValue">An output string with any invalid characters truncated</param>
        ''' <returns>True if any invalid characters were found; otherwise False</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsInvalidUriChars(
            inValue As String,
            allowWhiteSpace As Boolean,
            ByRef outValue As String
        ) As Boolean
            ' For empty or Nothing input outValue is left unchanged.
            If String.IsNullOrEmpty(inValue) Then
                Return False
            Else
                outValue = inValue

                Dim ch As Char
                Dim index As Integer
                Dim pos As Integer

                ' allowWhiteSpace drops only the separator test, so a space passes but tab, CR and
                ' LF still fail as control characters.
                For index = 0 To inValue.Length - 1

                    ' Get the next character from the value string.
                    ch = inValue.Chars(index)

                    ' If we allow whitespace we'll use a different set of invalid chars.
                    If allowWhiteSpace Then
                        ' Test the character to see if it is a control character or
                        ' with a value greater than 126.
                        If Char.IsControl(ch) OrElse Convert.ToInt32(ch) > 126 Then
                            outValue = inValue.Substring(0, pos)
                            Return True
                        End If
                    Else
                        ' Test the character to see if it is a control character,
                        ' a separator character or a character with a value less than 32 or
                        ' with a value greater than 126.
                        If Char.IsControl(ch) OrElse Char.IsSeparator(ch) OrElse Convert.ToInt32(ch) > 126 Then
                            outValue = inValue.Substring(0, pos)
                            Return True
                        End If

                    End If

                    pos += 1

                Next index

                Return False

            End If
        End Function

        ''' <summary>
        ''' Determines if the string contains any non-printable characters
        ''' </summary>
        ''' <param name="value">The string to be evaluated</param>
        ''' <returns>True if non-printable characters were found, otherwise False.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsNonPrintableChars(value As String, ByRef outValue As String) As Boolean
            If String.IsNullOrEmpty(value) Then
                Return False
            Else
                ' Only the found case writes outValue, holding the text before the first character
                ' in the non-printable set.
                Dim index As Integer = value.IndexOfAny(GetNonPrintableChars)
                If index > -1 Then
                    outValue = value.Substring(0, index)
                    Return True
                Else
                    Return False
                End If
            End If
        End Function

        ''' <summary>
        ''' Determines if the string contains the specified number of repeated characters
        ''' </summary>
        ''' <param name="inValue">The string to be evaluated</param>
        ''' <param name="count">The number of repeated characters</param>
        ''' <returns>True if the repeated characters were found; otherwise False</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsRepeatedCharacters(inValue As String, count As Integer) As Boolean
            ' Braces are doubled for String.Format, giving "(.)\1{n}": one character followed by n
            ' more copies. Count 2 matches "aaa" but not "aa". The dot does not match a line feed,
            ' and a Nothing input throws from Regex.
            Return Regex.IsMatch(inValue, String.Format("(.)\1{{{0}}}", count))
        End Function

        ''' <summary>
        ''' Determines whether the string contains an uppercase letter
        ''' </summary>
        ''' <param name="inValue">The string to be evaluated</param>
        ''' <returns>True if an uppercase letter was found; otherwise False</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ContainsUpperChars(inValue As String) As Boolean
            If String.IsNullOrEmpty(inValue) Then
                Return False
            End If
            ' Char.IsUpper is Unicode-aware, so accented capitals such as "É" count.
            For Each ch As Char In inValue
                If Char.IsUpper(ch) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns the MD5 hash of an input string as hexadecimal byte pairs separated by hyphens.
        ''' </summary>
        ''' <param name="value">The <see cref="System.String"/> to be hashed.</param>
        ''' <returns>Returns the hexadecimal MD5 hash of the input string.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function GetMD5Hash(value As String) As String
            ' Nothing and empty hash the same way, giving the MD5 of zero bytes.
            If String.IsNullOrEmpty(value) Then
                value = String.Empty
            End If

            Dim data As Byte() = Encoding.UTF8.GetBytes(value)
            Dim hashBytes As Byte()

            Using md5 As MD5 = MD5.Create()
                hashBytes = md5.ComputeHash(data)
            End Using

            ' The 16 hash bytes become uppercase hex pairs joined by hyphens, 47 characters in the
            ' form "0A-FF-...".
            Return BitConverter.ToString(hashBytes)
        End Function

        ''' <summary>
        ''' Returns a byte array of the input string's MD5 hash.
        ''' </summary>
        ''' <param name="value">The <see cref="System.String"/> to be hashed.</param>
        ''' <returns>Returns the bytes of the MD5 hash of the input string.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function GetMD5HashBytes(value As String) As Byte()
            If String.IsNullOrEmpty(value) Then
                value = String.Empty
            End If

            Dim data As Byte() = Encoding.UTF8.GetBytes(value)
            Dim hashBytes As Byte()

            Using md5 As MD5 = MD5.Create()
                hashBytes = md5.ComputeHash(data)
            End Using

            ' Always 16 bytes.
            Return hashBytes
        End Function

        ''' <summary>
        ''' Determines whether a specified index is contained within the zero-indexed source array.
        ''' </summary>
        ''' <param name="source">The array to be checked.</param>
        ''' <param name="index">The zero-based index indicating a position within the array.</param>
        ''' <returns>True if the <paramref name="source"/> contains the Array length is greater than the index.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function HasIndexOf(source As String(), index As Integer) As Boolean
            ' AndAlso short-circuits, so a Nothing array or negative index never reaches Count.
            If source IsNot Nothing AndAlso index > -1 AndAlso source.Count > index Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determines whether a specified index is contained within the zero-indexed source list.
        ''' </summary>
        ''' <param name="source">The list to be checked.</param>
        ''' <param name="index">The zero-based index to seek</param>
        ''' <returns>True if the index falls within the source list.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function HasIndexOf(source As List(Of String), index As Integer) As Boolean
            If source IsNot Nothing AndAlso index > -1 AndAlso source.Count > index Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Determines whether the specified character represents a hexadecimal digit.
        ''' </summary>
        ''' <param name="c">The character to be tested.</param>
        ''' <returns>True if <paramref name="c"/> is a hexadecimal digit.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function IsHexDigit(c As Char) As Boolean
            ' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9. The letters a to f
            ' pass in either case.
            If Char.IsDigit(c) Then
                Return True
            Else
                Select Case c.ToString.ToLowerInvariant
                    Case "a", "b", "c", "d", "e", "f"
                        Return True
                    Case Else
                        Return False
                End Select
            End If
        End Function

        ''' <summary>
        ''' Determines whether the string can be converted to a numeric type.
        ''' </summary>
        ''' <param name="instr">The string object.</param>
        ''' <returns>True if input string can be converted to a numeric type; otherwise False.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function IsNumeric(instr As String) As Boolean
            ' TryParse uses the current culture with NumberStyles.Number, so "1,234.5" passes
            ' under an English culture, "1e5" fails, and Nothing returns False.
            Dim number As Decimal
            Return Decimal.TryParse(instr, number)
        End Function

        ''' <summary>
        ''' Determines whether the specified <c>System.String</c> object has a latin character at the specified
        ''' position.
        ''' </summary>
        ''' <param name="s">The string object.</param>
        ''' <param name="index">The zero-based index position of the character in the string.</param>
        ''' <returns>True if the value of the character lies within the range 97 to 122; otherwise, false.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function IsLatin(s As [String], index As Int32) As Boolean
            ' A Nothing string or an out-of-range index returns False instead of throwing.
            If s Is Nothing OrElse index < 0 OrElse index >= s.Length Then
                Return False
            Else
                ' OR with &H20 folds A-Z onto a-z (65 Or 32 = 97) and leaves a-z unchanged, so
                ' only the 52 ASCII letters land in range. "@" becomes "`" and "[" becomes "{",
                ' both outside.
                Dim c As Char = Convert.ToChar(Convert.ToUInt32(s(index)) Or &H20UI)

                Return c >= "a"c AndAlso c <= "z"c
            End If
        End Function

        ''' <summary>
        ''' Determines whether a character lies in the set of latin characters
        ''' </summary>
        ''' <param name="inChar">A character.</param>
        ''' <returns>True if the value of the character lies within the range 97 to 122; otherwise, false.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function IsLatin(inChar As Char) As Boolean
            ' Same case folding as the indexed overload.
            Dim c As Char = Convert.ToChar(Convert.ToUInt32(inChar) Or &H20UI)
            Return c >= "a"c AndAlso c <= "z"c
        End Function

        ''' <summary>
        ''' Determines whether an array of strings is either <c>Nothing</c> or empty.
        ''' </summary>
        ''' <param name="stringArray">The array to be evaluated.</param>
        ''' <returns><c>True</c> if the array is <c>Nothing</c> or has a count of zero; otherwise <c>False</c>.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function IsNullOrEmpty(stringArray As String()) As Boolean
            Return stringArray Is Nothing OrElse stringArray.Count = 0
        End Function

        ''' <summary>
        ''' Truncates the first specified number of characters from the string.
        ''' </summary>
        ''' <param name="instr">The string object.</param>
        ''' <param name="number">Specifies the number of characters to be removed from the first part of the string, the operation will begin at position 0 and proceed to length - 1.</param>
        ''' <returns>A string object.</returns>
        ''' <remarks>Returns an empty string if the number of characters is equal to the length of the string.</remarks>
        <Runtime.CompilerServices.Extension>
        Public Function RemoveFirst(instr As String, number As Integer) As String
            ' number must be 0 to Length; a larger or negative value throws
            ' ArgumentOutOfRangeException.
            Return instr.Substring(number)
        End Function

        ''' <summary>
        ''' Truncates the first character from the specified string.
        ''' </summary>
        ''' <param name="instr">The string object.</param>
        ''' <returns>A string object.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function RemoveFirstCharacter(instr As String) As String
            ' An empty string throws because position 1 is past its end.
            Return instr.Substring(1)
        End Function

        ''' <summary>
        ''' Truncates the last specified number of characters from the string.
        ''' </summary>
        ''' <param name="instr">The string object.</param>
        ''' <param name="number">The number of characters to be removed</param>
        ''' <returns>A string object.</returns>
        ''' <remarks>Returns an empty string if the number of characters is equal to the length of the string.</remarks>
        <Runtime.CompilerServices.Extension>
        Public Function RemoveLast(instr As String, number As Integer) As String
            ' number must be 0 to Length; "abcde" with 2 gives "abc".
            Return instr.Substring(0, instr.Length - number)
        End Function

        ''' <summary>
        ''' Truncates the last character from the specified string.
        ''' </summary>
        ''' <param name="instr">The string object.</param>
        ''' <returns>A string object.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function RemoveLastCharacter(instr As String) As String
            ' An empty string throws because the length becomes -1.
            Return instr.Substring(0, instr.Length - 1)
        End Function

        ''' <summary>
        ''' Removes the trailing newline.
        ''' </summary>
        ''' <param name="value">The value.</param>
        ''' <returns>String.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function RemoveTrailingNewline(value As String) As String
            ' Nothing becomes an empty string.
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            ElseIf value.EndsWith(Environment.NewLine) Then
                ' Only one trailing newline is removed.
                Return value.Substring(0, value.Length - Environment.NewLine.Length)
            Else
                Return value
            End If
        End Function

        ''' <summary>
        ''' This extension method can be used to replace any substring within a string. Replaces the
        ''' substring in the original string, beginning at the startIndex and with the
        ''' given length, with the replacement string.
        ''' </summary>
        ''' <param name="originalString">Original string</param>
        ''' <param name="index">The starting index for the substring to replace.</param>
        ''' <param name="length">The length of the substring to replace.</param>
        ''' <param name="replacementString">The string to replace the substring with.</param>
        ''' <returns>String with substring replaced.</returns>
        '''<example>
        '''Dim myString As String = "This is my cat."
        '''myString = myString.ReplaceSubstring(11, 3, "dog")
        ''' ' myString now equals "This is my dog."
        '''</example>
        <Runtime.CompilerServices.Extension>
        Public Function ReplaceSubstring(
            originalString As String,
            index As Integer,
            length As Integer,
            replacementString As String
        ) As String
            ' Empty or Nothing input returns empty without checking index or length.
            If String.IsNullOrEmpty(originalString) Then
                Return String.Empty
            Else
                ' index must point at an existing character, so it cannot equal the length. In the
                ' example "cat" spans 11 to 13 of "This is my cat.".
                If index < 0 OrElse index > originalString.Length - 1 Then
                    Throw New ArgumentException("Index value is outside the range of valid values.")
                ElseIf index + length > originalString.Length Then
                    Throw New ArgumentException("Length value is outside the range of valid values.")
                End If

                ' Remove runs before Insert at the same index, so the replacement may differ in
                ' length from the removed span.
                Dim sb As New Text.StringBuilder(originalString)
                sb.Remove(index, length)
                sb.Insert(index, replacementString)
                Return sb.ToString()
            End If
        End Function

        ''' <summary>
        ''' Converts a long integer to a human readable file size.
        ''' </summary>
        ''' <param name="size">A positive, zero, or negative whole number.</param>
        ''' <returns>A formatted string containing a human readable file size.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToFileSize(size As Long) As String
            ' Negative sizes fall into this branch and are shown as bytes.
            If size < 1024 Then
                Return size.ToString("#,0.##") & " bytes"
            ElseIf size < 1024 ^ 2 Then
                ' Integer division truncates here, so 1536 shows "1KB". Later branches divide as
                ' Double and keep up to two decimals, so 1572864 shows "1.5MB".
                Return (size \ 1024).ToString("#,0.##") & "KB"
            ElseIf size < 1024 ^ 3 Then
                Return (size / (1024 ^ 2)).ToString("#,0.##") & "MB"
            ElseIf size < 1024 ^ 4 Then
                Return (size / (1024 ^ 3)).ToString("#,0.##") & "GB"
            ElseIf size < 1024 ^ 5 Then
                Return (size / (1024 ^ 4)).ToString("#,0.##") & "TB"
            ElseIf size < 1024 ^ 6 Then
                Return (size / (1024 ^ 5)).ToString("#,0.##") & "PB"
            End If
            ' Long.MaxValue is below 8 times 1024^6, so this branch shows at most about "8EB".
            Return (size / (1024 ^ 6)).ToString("#,0.##") & "EB"
        End Function

        ''' <summary>
        ''' Returns the string representation of a time period.
        ''' </summary>
        ''' <param name="span">A TimeSpan structure.</param>
        ''' <returns>A string formatted as a compact time string.</returns>
        ''' <remarks>
        ''' The returned string typically indicates the span of the time period.
        ''' Example: <code>A time span of 2 days, 4 minutes, and 2 seconds would be returned as '2d 4m 2s'</code>
        ''' </remarks>
        <Runtime.CompilerServices.Extension>
        Public Function ToFormattedCompactString(span As TimeSpan) As String
            Dim result As New Text.StringBuilder
            Try
                ' The singular label is used only for exactly 1, and a zero unit is omitted. Each
                ' later unit adds a space first only when text already exists, so there is no
                ' leading space.
                If span.Days > 1 Then
                    result.Append(span.Days).Append(" "c).Append(CompactDays)
                ElseIf span.Days = 1 Then
                    result.Append(span.Days).Append(" "c).Append(CompactDay)
                End If

                If span.Hours > 1 Then
                    If result.Length > 0 Then
                        result.Append(" ")
                    End If
                    result.Append(span.Hours).Append(" "c).Append(CompactHours)
                ElseIf span.Hours = 1 Then
                    If result.Length > 0 Then
                        result.Append(" ")
                    End If
                    result.Append(span.Hours).Append(" "c).Append(CompactHour)
                End If

                ' With any days, minutes and seconds are never shown: 2 days, 3 hours and 5
                ' minutes yields only the day and hour parts.
                If span.Days > 0 Then Return result.ToString()

                If span.Minutes > 1 Then
                    If result.Length > 0 Then
                        result.Append(" ")
                    End If
                    result.Append(span.Minutes).Append(" "c).Append(CompactMinutes)
                ElseIf span.Minutes = 1 Then
                    If result.Length > 0 Then
                        result.Append(" ")
                    End If
                    result.Append(span.Minutes).Append(" "c).Append(CompactMinute)
                End If

                ' Reached only with no days; any hours end the string before seconds.
                If span.Hours > 0 Then Return result.ToString()

                If span.Seconds > 1 Then
                    If result.Length > 0 Then
                        result.Append(" ")
                    End If
                    result.Append(span.Seconds).Append(" "c).Append(CompactSeconds)
                ElseIf span.Seconds = 1 Then
                    If result.Length > 0 Then
                        result.Append(" ")
                    End If
                    result.Append(span.Seconds).Append(" "c).Append(CompactSecond)
                ElseIf span.Minutes = 0 Then
                    ' Reached only when minutes and seconds are both zero, so a zero span yields
                    ' "0" with the plural seconds label rather than an empty string.
                    result.Append(span.Seconds).Append(" "c).Append(CompactSeconds)
                End If

            Catch
                ' Any failure returns whatever text was built so far.
                Return result.ToString()
            End Try

            Return result.ToString()
        End Function

        ''' <summary>
        ''' Returns the string representation of a file size.
        ''' </summary>
        ''' <param name="value">A number of bytes.</param>
        ''' <param name="numberOfDigits">Indicates the number of decimal place characters required.</param>
        ''' <returns>A string formatted as the number of bytes followed by the capacity specifier.</returns>
        ''' <remarks>
        ''' The specified number of decimal place characters are included in the output.
        ''' </remarks>
        <Runtime.CompilerServices.Extension>
        Public Function ToFormattedString(value As Long, numberOfDigits As Integer) As String
            ' Everything under 1048576 (1024^2), including zero and negative values, is shown in
            ' KB.
            Select Case value
                Case < 1048576
                    Return (value / 1024).ToString("N" & numberOfDigits) & " " & KilobytesText
                Case < 1073741824
                    Return (value / 1048576).ToString("N" & numberOfDigits) & " " & MegabytesText
                Case < 1099511627776
                    Return (value / 1073741824).ToString("N" & numberOfDigits) & " " & GigabytesText
                Case < 1125899906842624
                    Return (value / 1099511627776).ToString("N" & numberOfDigits) & " " & TerabytesText
                Case Else
                    Return (value / 1125899906842624).ToString("N" & numberOfDigits) & " " & PetabytesText
            End Select
        End Function

        ''' <summary>
        ''' Returns the string representation of a file size.
        ''' </summary>
        ''' <param name="value">A number of bytes.</param>
        ''' <returns>A string formatted as the number of bytes followed by the capacity specifier.</returns>
        ''' <remarks>
        ''' The Value is represented in bytes followed by the Capacity Specifier.
        ''' Example: <code>Value = 1000000, output = 977 KB</code>
        ''' </remarks>
        <Runtime.CompilerServices.Extension>
        Public Function ToFormattedString(value As Long) As String
            ' Thresholds are powers of 1024, and "#,0" rounds to whole units: 1000000 / 1024 =
            ' 976.56 gives "977".
            Select Case value
                Case < 1048576
                    Return (value / 1024).ToString("#,0") & " " & KilobytesText
                Case < 1073741824
                    Return (value / 1048576).ToString("#,0") & " " & MegabytesText
                Case < 1099511627776
                    Return (value / 1073741824).ToString("#,0") & " " & GigabytesText
                Case < 1125899906842624
                    Return (value / 1099511627776).ToString("#,0") & " " & TerabytesText
                Case Else
                    Return (value / 1125899906842624).ToString("#,0") & " " & PetabytesText
            End Select
        End Function

        ''' <summary>
        ''' Returns the string representation of a file size.
        ''' </summary>
        ''' <param name="value">A number of bytes.</param>
        ''' <returns>A string formatted as the number of bytes followed by the capacity specifier.</returns>
        ''' <remarks>
        ''' The Value is represented in bytes followed by the Capacity Specifier.
        ''' Example: <code>Value = 1000000, output = 977 KB</code>
        ''' </remarks>
        <Runtime.CompilerServices.Extension>
        Public Function ToFormattedString(value As ULong) As String
            ' In VB, / on a ULong yields a Double, so the fraction is kept until the final
            ' rounding.
            Select Case value
                Case < 1048576UL
                    Return (value / 1024).ToString("#,0") & " " & KilobytesText
                Case < 1073741824UL
                    Return (value / 1048576).ToString("#,0") & " " & MegabytesText
                Case < 1099511627776UL
                    Return (value / 1073741824).ToString("#,0") & " " & GigabytesText
                Case < 1125899906842624UL
                    Return (value / 1099511627776).ToString("#,0") & " " & TerabytesText
                Case Else
                    Return (value / 1125899906842624).ToString("#,0") & " " & PetabytesText
            End Select
        End Function

        ''' <summary>
        ''' Returns the string representation of a time period.
        ''' </summary>
        ''' <param name="span">A TimeSpan structure.</param>
        ''' <returns>A string formatted as a human readable time string.</returns>
        ''' <remarks>
        ''' The returned string typically indicates the span of the time period.
        ''' Example: <code>A time span of 2 days, 4 minutes, and 2 seconds would be returned as
        ''' '2 days, 4 minutes, 2 seconds'</code>
        ''' </remarks>
        <Runtime.CompilerServices.Extension>
        Public Function ToFormattedString(span As TimeSpan) As String
            ' The largest non-zero unit picks the format, and every smaller unit is then shown
            ' even when zero. Milliseconds are padded to three digits, so 1 h 0 min 5.042 s shows
            ' 1, 0 and 5.042 with their labels.
            If span.Days > 0 Then
                Return String.Format("{0} {1} {2} {3} {4} {5} {6}.{7:000} {8}",
                                     span.Days, DaysText, span.Hours, HoursText, span.Minutes, MinutesText, span.Seconds, span.Milliseconds, SecondsText)
            End If
            If span.Hours > 0 Then
                Return String.Format("{0} {1} {2} {3} {4}.{5:000} {6}",
                                     span.Hours, HoursText, span.Minutes, MinutesText, span.Seconds, span.Milliseconds, SecondsText)
            End If
            If span.Minutes > 0 Then
                Return String.Format("{0} {1} {2}.{3:000} {4}",
                                     span.Minutes, MinutesText, span.Seconds, span.Milliseconds, SecondsText)
            End If
            ' Under one minute only seconds and milliseconds appear: 750 ms gives "0.750" and the
            ' seconds label.
            Return String.Format("{0}.{1:000} {2}", span.Seconds, span.Milliseconds, SecondsText)
        End Function

        ''' <summary>
        ''' Converts a long integer to a human readable megabyte string.
        ''' </summary>
        ''' <param name="value">A positive, zero, or negative whole number.</param>
        ''' <returns>A formatted string containing a human readable megabyte size.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToMegabytes(value As Long) As String
            ' 1048576 is 1024 * 1024, and the result is rounded to whole units: 5242880 gives
            ' "5MB".
            Return (value / 1048576).ToString("#,0") & "MB"
        End Function

        ''' <summary>
        ''' Truncates the string value at the specified length.
        ''' </summary>
        ''' <param name="value">The string to be truncated.</param>
        ''' <param name="maxLength">The maximum length of the string.</param>
        ''' <returns>The string truncated to the specified length.</returns>
        ''' <exception cref="ArgumentOutOfRangeException">[ArgumentOutOfRangeException].</exception>
        <Runtime.CompilerServices.Extension>
        Public Function Truncate(value As String, maxLength As Integer) As String
            ' Nothing comes back as Nothing, not empty. A negative maxLength with non-empty input
            ' throws from Substring.
            If String.IsNullOrEmpty(value) Then Return value
            Return If(value.Length <= maxLength, value, value.Substring(0, maxLength))
        End Function

        ''' <summary>
        ''' Truncates a string at the first non-printable character
        ''' </summary>
        ''' <param name="value">The string for which to return the longest print-safe
        ''' substring.
        ''' </param>
        ''' <returns>The longest leading substring in value that contains only printable
        ''' characters.
        ''' </returns>
        <Runtime.CompilerServices.Extension>
        Public Function TruncateAtNonPrintableChars(value As String) As String
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            Else
                ' The scan stops at the first code in the non-printable set; tab, CR, LF and
                ' escape do not stop it.
                Dim index As Integer = value.IndexOfAny(GetNonPrintableChars)
                If index >= 0 Then
                    Return value.Substring(0, index)
                Else
                    Return value
                End If
            End If
        End Function

        ''' <summary>
        ''' Replaces the literal values in a string to their escape sequence
        ''' i.e. "\t" is replaced with tab
        ''' </summary>
        ''' <param name="value">The value to be evaluated</param>
        ''' <returns>The unescaped string value</returns>
        <Runtime.CompilerServices.Extension>
        Public Function Unescape(value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            ' Only the two-character sequences \r, \n and \t become CR (13), LF (10) and tab (9);
            ' other backslash sequences stay as typed.
            Return value.Replace("\r", Convert.ToChar(13)).Replace("\n", Convert.ToChar(10)).Replace(
                "\t", Convert.ToChar(9))
        End Function

    End Module

End Namespace
