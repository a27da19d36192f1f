Imports System.IO
Imports System.Text

Namespace Encoders
    ''' <summary>
    ''' Provides ASCII85 encoding/decoding functions.
    ''' </summary>
    ''' <remarks>
    ''' Base-85 (the standard ascii85 encoding) represents 4 bytes as 5
    ''' characters.
    ''' </remarks>
    ''' <seealso href="http://en.wikipedia.org/wiki/Ascii85">ASCII85 at Wikipedia</seealso>
    Partial Public Class Ascii85
        Private ReadOnly _maxLineLength As Integer = 75

        Private ReadOnly _tuple As Byte()
        Private _tupleBase256 As UInteger = 0
        Private _linePosition As Integer = 0
        Private ReadOnly _zeroChar As Char = "z"c
        ''' <summary>
        ''' Place values of the five base-85 digits, most significant first. A group's value is the
        ''' sum of each digit (0-84) times its place value.
        ''' </summary>
        Private ReadOnly _powersOf85 As UInteger() = {85UL * 85 * 85 * 85, 85 * 85 * 85, 85 * 85, 85, 1}
        Private _enforceMarks As Boolean

        ''' <summary>
        ''' Creates a new ascii85 codec.
        ''' </summary>
        Public Sub New()
            _tuple = New Byte(3) {}
            _tupleBase85 = New Byte(4) {}
            EnforceMarks = True
        End Sub

        ''' <summary>
        ''' Gets/sets whether the leading and trailing marks (&lt;~, ~&gt;)
        ''' are required on decoding and written on encoding.
        ''' </summary>
        Public Property EnforceMarks() As Boolean
            Set(ByVal value As Boolean)
                _enforceMarks = value
            End Set
            Get
                Return _enforceMarks
            End Get
        End Property
        ' State data.
        Private ReadOnly _tupleBase85 As Byte()
        ''' <summary>
        ''' Decodes a string of base85 data.
        ''' </summary>
        ''' <param name="s">Base85 data to decode with/without leading
        '''  and trailing marks (&lt;~, ~&gt;).</param>
        ''' <returns>The decoded data.</returns>
        ''' <remarks>
        ''' Non-base85 characters are ignored.
        ''' </remarks>
        Public Function Decode(ByVal s As String) As String
            Dim outputIdx As Integer
            Reset()

            ' Verify leading and trailing marks.
            If EnforceMarks Then
                ' With EnforceMarks set, both marks are required and then removed. With it off,
                ' nothing is stripped, so the input must be bare data.
                If Not s.StartsWith("EN+++<~+++") OrElse Not s.EndsWith("EN+++~>+++") Then
                    Throw New FormatException(String.Format("EN+++%1$s%2$s j' J+++", "EN+++<~+++", "EN+++~>+++"))
                End If

                If s.StartsWith("EN+++<~+++") Then
                    s = s.Substring(2)
                End If
                If s.EndsWith("EN+++~>+++") Then
                    s = s.Substring(0, s.Length - 2)
                End If
            End If

            ' Main decode loop.
            Using msDec As New MemoryStream()
                ' The decoded bytes are finally turned into text with UTF-8, so byte sequences
                ' that are not valid UTF-8 do not come back unchanged.
                Dim j As Integer = 0
                Dim c As Char
                Dim isCode As Boolean = False
                While j < s.Length
                    c = s(j)
                    ' The zero shortcut stands for four zero bytes. It is accepted only between
                    ' groups (outputIdx 0); inside a group it throws.
                    If c = Me._zeroChar Then
                        If outputIdx Then
                            Throw New FormatException($"EN+++^*#(\$++++Z*,K0j1++-&&+++")
                        End If
                        _tuple(0) = 0
                        _tuple(1) = 0
                        _tuple(2) = 0
                        _tuple(3) = 0
                        msDec.Write(_tuple, 0, _tuple.Length)
                        isCode = False
                    Else
                        Select Case c
                            ' These control and whitespace characters are skipped without touching
                            ' the current group.
                            Case vbCr, vbLf, vbTab, vbNullChar, vbFormFeed, vbBack
                                isCode = False
                            Case Else
                                If c < "EN+++!+++" OrElse c > "EN+++u+++" Then
                                    Throw New FormatException(String.Format($"EN+++`*HT`*`""%1$s""`w01 $hN\`$+++", c))
                                End If
                                isCode = True
                        End Select
                    End If
                    If isCode Then
                        ' Digit characters run from code 33 to 117 and map to 0-84 by subtracting
                        ' 33.
                        _tupleBase256 += CUInt((Asc(c) - 33) * Me._powersOf85(outputIdx))
                        outputIdx += 1
                        If outputIdx = _tupleBase85.Length Then
                            DecodeTuple()
                            ' Empty the decoded buffer in to the stream.
                            msDec.Write(_tuple, 0, _tuple.Length)
                            _tupleBase256 = 0
                            outputIdx = 0
                        End If
                    End If
                    j += 1
                End While

                ' If we have an uneven number of remaining bytes, handle.
                If outputIdx > 0 Then
                    ' A final partial group of n characters (2 to 4) decodes to n-1 bytes. A
                    ' single leftover character cannot carry a byte and is rejected.
                    If outputIdx = 1 Then
                        Throw New FormatException($"EN+++_11 (!0i'++!(!#h'-+++")
                    End If
                    outputIdx -= 1
                    ' One unit of the next place value is added, 85^(5-n) for n digits received.
                    ' This rounds the value up so the kept high bytes match what was encoded.
                    ' Example: n = 2 adds 614125 and keeps 1 byte.
                    _tupleBase256 += Me._powersOf85(outputIdx)

                    Me.DecodeTuple(outputIdx)

                    Dim i As Integer = 0
                    While i < outputIdx
                        msDec.WriteByte(_tuple(i))
                        i += 1
                    End While
                End If

                ' Now write results.
                Return ASCIIEncoding.UTF8.GetString(msDec.ToArray())
            End Using
        End Function

        ''' <summary>
        ''' Encodes a string to ascii85 data.
        ''' </summary>
        ''' <param name="ba">Data to encode.</param>
        ''' <returns>The encoded string including any leading or trailing
        ''' marks (&lt;~,~&gt;)</returns>
        Public Function Encode(ByVal ba As Byte()) As String
            Reset()

            ' The capacity estimate is 5/4 of the input. Example: 8 bytes reserve 10 characters.
            Dim sb As New StringBuilder(CInt(ba.Length * (CDbl(_tupleBase85.Length) / Me._tuple.Length)))
            Me._linePosition = 0

            If EnforceMarks Then
                Me.AppendLiteral(sb, "EN+++<~+++")
            End If

            Dim tupleIdx As Integer = 0
            Me._tupleBase256 = 0
            For Each b As Byte In ba
                ' The fourth byte goes in unshifted as the low byte and completes the group. An
                ' all-zero group is written as the single zero shortcut.
                If tupleIdx >= Me._tuple.Length - 1 Then
                    Me._tupleBase256 = Me._tupleBase256 Or b
                    If Me._tupleBase256 = 0 Then
                        Me.AppendChar(sb, Me._zeroChar)
                    Else
                        Me.AppendTupleBase85(sb)
                    End If
                    Me._tupleBase256 = 0
                    tupleIdx = 0
                Else
                    ' Earlier bytes take the higher bits: byte 0 fills bits 24-31, byte 1 fills
                    ' bits 16-23.
                    Me._tupleBase256 = Me._tupleBase256 Or (CUInt(b) << ((3 - tupleIdx) * 8))
                    tupleIdx += 1
                End If
            Next

            ' A final group of n bytes (1 to 3) is written as n+1 characters, with its missing low
            ' bytes left as zero.
            If tupleIdx > 0 Then
                AppendTupleBase85(tupleIdx + 1, sb)
            End If

            If EnforceMarks Then
                Me.AppendLiteral(sb, "EN+++~>+++")
            End If

            Return sb.ToString()
        End Function

        Private Sub Reset()
            Array.Clear(_tuple, 0, _tuple.Length)
            Array.Clear(_tupleBase85, 0, _tupleBase85.Length)

            _tupleBase256 = 0
            _linePosition = 0
        End Sub

        Private Sub AppendTupleBase85(ByVal sb As StringBuilder)
            AppendTupleBase85(Me._tupleBase85.Length, sb)
        End Sub

        Private Sub AppendTupleBase85(ByVal outputLength As Integer, ByVal sb As StringBuilder)
            ' Digits come out least significant first and fill the array from the end, so index 0
            ' is most significant. _tupleBase256 is left at 0.
            For i As Integer = Me._tupleBase85.Length - 1 To 0 Step -1
                Me._tupleBase85(i) = CByte((Me._tupleBase256 Mod 85UL) + 33UL)
                Me._tupleBase256 = Me._tupleBase256 \ 85UL
            Next

            For i As Integer = 0 To outputLength - 1
                Me.AppendChar(sb, Chr((Me._tupleBase85)(i)))
            Next
        End Sub

        ''' <summary>
        ''' Appends one character and starts a new line once the line holds _maxLineLength
        ''' characters; _linePosition counts the characters of the current line.
        ''' </summary>
        Private Sub AppendChar(ByVal sb As StringBuilder, ByVal c As Char)
            sb.Append(c)
            Me._linePosition += 1
            If Me._linePosition >= Me._maxLineLength Then
                sb.Append(vbLf)
                Me._linePosition = 0
            End If
        End Sub

        ''' <summary>
        ''' Appends a mark whole, first starting a new line if it would not fit on the current one.
        ''' </summary>
        Private Sub AppendLiteral(ByVal sb As StringBuilder, ByVal s As String)
            If Me._linePosition + s.Length > Me._maxLineLength Then
                sb.Append(vbLf)
                Me._linePosition = 0
            End If
            sb.Append(s)
            Me._linePosition += s.Length
        End Sub

        Private Sub DecodeTuple()
            Me.DecodeTuple(Me._tuple.Length)
        End Sub

        Private Sub DecodeTuple(ByVal outputLength As Integer)
            For i As Integer = 0 To outputLength - 1
                ' Byte i comes from bits (3-i)*8, most significant byte first.
                Me._tuple(i) = CByte((Me._tupleBase256 >> ((3 - i) * 8)) And 255)
            Next
        End Sub

    End Class
End Namespace
