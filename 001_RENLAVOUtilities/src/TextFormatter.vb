' Builds a fixed-width text listing of binary fields in one StringBuilder that only ever grows,
' and ToString returns everything appended so far. The constructor writes a heading. Titles write
' a dashed rule and the column header row, and each typed Append overload turns one value into a
' row through AppendRow. Rows have four columns: an address of 13 characters, a type name of 10, a
' value of 43, and free information text. Most value methods come in pairs, one leaving the
' address column blank and one filling it from an offset. Rows appear in exactly the order the
' methods are called.
Imports System.Text

Public Class TextFormatter
    ''' <summary>
    ''' The only state: every method appends here and nothing is ever removed, so the text only
    ''' grows until ToString reads it.
    ''' </summary>
    Private ReadOnly _builder As StringBuilder
    ''' <summary>
    ''' Dashed rule written under every title by both AppendTitle overloads.
    ''' </summary>
    Private ReadOnly _separator As String = New String("-"c, 108)

    Public Sub New()
        ' Writes the heading with the year of the local clock at construction, ends that line,
        ' then adds one blank line.
        _builder = New StringBuilder().AppendFormat("DECOMPILATION OF {0} CONTAINER", Now.Year).AppendLine().AppendLine()
    End Sub

    Public Overrides Function ToString() As String
        ' Returns everything appended so far; the builder is not reset, so later appends still
        ' extend the same text.
        Return _builder.ToString()
    End Function

    Public Sub AppendTitle(ByVal title As String)
        ' The column header row is repeated under every title, so each section carries its own
        ' headers.
        _builder.AppendLine(title)
        _builder.AppendLine(_separator)
        AppendColumnHeaders()
        _builder.AppendLine()
    End Sub

    Public Sub AppendTitle(ByVal offset As Long, ByVal title As String)
        ' The x8 format is lowercase and at least eight digits wide; e.g. offset 6700 and title
        ' Header give 0x00001a2c : Header, and offsets above 0xffffffff simply print more digits.
        Dim actual As String = String.Format("0x{0:x8} : {1}", offset, title)
        _builder.AppendLine(actual)
        _builder.AppendLine(_separator)
        AppendColumnHeaders()
        _builder.AppendLine()
    End Sub

    Public Sub AppendSubTitle(ByVal subTitle As String)
        ' The address column is left as 13 spaces; PadRight only adds trailing spaces and never
        ' cuts a longer subtitle.
        Dim left As String = String.Empty
        Dim right As String = subTitle
        ' Unlike AppendSubTitleNoLeadingBlank, a blank line is written both before and after the
        ' subtitle.
        _builder.AppendLine()
        _builder.Append(left.PadRight(13))
        _builder.AppendLine(right.PadRight(43))
        _builder.AppendLine()
    End Sub

    Public Sub AppendSubTitle(ByVal offset As Long, ByVal subTitle As String)
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim right As String = subTitle
        _builder.AppendLine()
        _builder.Append(left.PadRight(13))
        _builder.AppendLine(right.PadRight(43))
        _builder.AppendLine()
    End Sub

    ''' <summary>
    ''' Same layout as AppendSubTitle minus the blank line before the subtitle, so only the trailing
    ''' blank line is written.
    ''' </summary>
    Public Sub AppendSubTitleNoLeadingBlank(ByVal subTitle As String)
        Dim left As String = String.Empty
        Dim right As String = subTitle
        _builder.Append(left.PadRight(13))
        _builder.AppendLine(right.PadRight(43))
        _builder.AppendLine()
    End Sub

    Public Sub AppendSubTitleNoLeadingBlank(ByVal offset As Long, ByVal subTitle As String)
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim right As String = subTitle
        _builder.Append(left.PadRight(13))
        _builder.AppendLine(right.PadRight(43))
        _builder.AppendLine()
    End Sub

    Public Sub AppendLine()
        _builder.AppendLine()
    End Sub

    Public Sub AppendLine(ByVal value As String)
        _builder.AppendLine(value)
    End Sub

    ''' <summary>
    ''' The type column comes from the runtime type name with System. removed, here Byte, and the
    ''' value is two uppercase hex digits, e.g. 10 gives 0x0A; an empty or Nothing information
    ''' selects the three-column AppendRow.
    ''' </summary>
    Public Sub Append(ByVal value As Byte, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X2}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As Byte, Optional ByVal information As String = "")
        ' Same row as the overload above, but the address column holds the offset as 0x plus eight
        ' lowercase hex digits.
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X2}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    ''' <summary>
    ''' The type column reads String from value itself, so a Nothing value throws
    ''' NullReferenceException at GetType; the text is printed unchanged in the value column.
    ''' </summary>
    Public Sub AppendString(ByVal value As String)
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = value
        AppendRow(left, center, right)
    End Sub

    ''' <summary>
    ''' Always uses the four-column row, even when information is empty.
    ''' </summary>
    Public Sub AppendString(ByVal value As String, ByVal information As String)
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = value
        AppendRow(left, center, right, information)
    End Sub

    Public Sub AppendString(ByVal offset As Long, ByVal value As String)
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = value
        AppendRow(left, center, right)
    End Sub

    Public Sub AppendString(ByVal offset As Long, ByVal value As String, ByVal information As String)
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = value
        AppendRow(left, center, right, information)
    End Sub

    Public Sub Append(ByVal value() As Byte, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' The type column reads Byte[]; BitConverter gives pairs like 0A-FF, turned into 0A FF, so
        ' an empty array prints nothing, and 16 bytes make 47 characters, more than the
        ' 43-character value column, which shifts the information text right.
        Dim right As String = BitConverter.ToString(value).Replace("-"c, " "c)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value() As Byte, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = BitConverter.ToString(value).Replace("-"c, " "c)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As Short, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' X4 formats the Short at its own width, so -1 prints 0xFFFF rather than a minus sign.
        Dim right As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As Short, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As UShort, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' Also X4, so a UShort and a Short with the same bits, such as 65535 and -1, print the
        ' same value and differ only in the type column.
        Dim right As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As UShort, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X4}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As Int32, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' Eight hex digits; a negative Int32 such as -2 prints 0xFFFFFFFE.
        Dim right As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As Int32, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As UInt32, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' UInt32 prints like Int32 with eight digits, e.g. 4294967294 gives 0xFFFFFFFE, with
        ' UInt32 in the type column.
        Dim right As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As UInt32, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X8}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As Long, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' Sixteen hex digits, so the value text is 18 characters and fits the 43-character column;
        ' -1 prints sixteen Fs.
        Dim right As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As Long, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As ULong, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' ULong uses the same 16-digit form as Long.
        Dim right As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As ULong, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = String.Format("0x{0:X16}", value)
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal value As Guid, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        ' Guid.ToString gives the hyphenated 36-character form, uppercased here, so it fits the
        ' value column.
        Dim right As String = value.ToString().ToUpperInvariant()
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub Append(ByVal offset As Long, ByVal value As Guid, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = value.ToString().ToUpperInvariant()
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    ''' <summary>
    ''' The type column is written literally, and any nonzero value is shown as True, e.g. 2 gives
    ''' 0x00000002 (True) and 0 gives 0x00000000 (False).
    ''' </summary>
    Public Sub AppendBoolean(ByVal value As Int32, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = "Int32"
        Dim right As String = String.Format("0x{0:X8} ({1})", value, (value <> 0).ToString())
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub AppendBoolean(ByVal value As UInt32, Optional ByVal information As String = "")
        Dim left As String = String.Empty
        Dim center As String = "UInt32"
        ' Same rule for UInt32: the test is value <> 0, so only zero prints False.
        Dim right As String = String.Format("0x{0:X8} ({1})", value, (value <> 0).ToString())
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    ''' <summary>
    ''' Only an offset form exists for Boolean; the value column is Boolean.ToString, True or False.
    ''' </summary>
    Public Sub Append(ByVal offset As Long, ByVal value As Boolean, Optional ByVal information As String = "")
        Dim left As String = String.Format("0x{0:x8}", offset)
        Dim center As String = value.[GetType]().ToString().Replace("System.", String.Empty)
        Dim right As String = value.ToString()
        If String.IsNullOrEmpty(information) Then
            AppendRow(left, center, right)
        Else
            AppendRow(left, center, right, information)
        End If
    End Sub

    Public Sub AppendGuid(ByVal buffer() As Byte, ByVal information As String)
        ' New Guid requires exactly 16 bytes and throws ArgumentException otherwise; it reads the
        ' first three groups little-endian.
        Dim guid As Guid = New Guid(buffer)
        ' This row skips AppendRow, so there is no address column; 0x plus the 36-character guid
        ' is longer than 5, so PadRight(5) adds nothing and the information follows the guid text
        ' directly.
        _builder.Append("Guid".PadRight(10)).Append(("0x" & guid.ToString()).PadRight(5)).AppendLine(information)
    End Sub

    Public Sub Offset(ByVal br As IO.BinaryReader)
        ' Reads the stream position without moving it; a stream that cannot seek may throw here.
        Dim offset As Long = br.BaseStream.Position
        _builder.AppendLine()
        ' E.g. position 4096 prints Address, three spaces, ->, 0x00001000 and 4096 padded to 10;
        ' the 10-character hex text exactly fills its padding, so no space separates it from the
        ' decimal.
        _builder.Append("Address".PadRight(10)).Append("->").Append((String.Format("0x{0:x8}", offset)).PadRight(10)).Append(offset.ToString().PadRight(10)).AppendLine()
    End Sub

    ''' <summary>
    ''' These widths, 13, 10 and 43, must match AppendRow and the subtitle padding, or headers and
    ''' rows drift out of line.
    ''' </summary>
    Private Sub AppendColumnHeaders()
        _builder.Append("Address".PadRight(13))
        _builder.Append("Type".PadRight(10))
        _builder.Append("Value".PadRight(43))
        _builder.AppendLine("Information")
    End Sub

    ''' <summary>
    ''' Three-column row: the value is padded to 43 and the line ends, so the row carries trailing
    ''' spaces but no information.
    ''' </summary>
    Private Sub AppendRow(ByVal addressText As String, ByVal typeName As String, ByVal valueText As String)
        _builder.Append((addressText).PadRight(13))
        _builder.Append((typeName).PadRight(10))
        _builder.AppendLine((valueText).PadRight(43))
    End Sub

    ''' <summary>
    ''' Four-column row: information follows the padded value on the same line and is not padded
    ''' itself.
    ''' </summary>
    Private Sub AppendRow(ByVal addressText As String, ByVal typeName As String, ByVal valueText As String, ByVal information As String)
        _builder.Append((addressText).PadRight(13))
        _builder.Append((typeName).PadRight(10))
        _builder.Append((valueText).PadRight(43))
        _builder.AppendLine(information)
    End Sub
End Class
