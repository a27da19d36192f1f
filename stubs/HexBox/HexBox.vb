' Stand-in for the Be.Windows.Forms.HexBox control (not available here). It draws the bytes of its
' ByteProvider as hex, with line offsets, a column header and a text column, lets the mouse select
' a range (Ctrl+A all of it), and copies the selection as bytes (Ctrl+C) or as hex text. Editing is
' not rebuilt: ReadOnly keeps its value only.
Imports System.IO
Imports System.Text

Namespace Be.Windows.Forms

    ''' <summary>The bytes a HexBox shows.</summary>
    Public Interface IByteProvider
        ReadOnly Property Length As Long
        Function ReadByte(index As Long) As Byte
    End Interface

    ''' <summary>
    ''' Unlike the library's DynamicByteProvider, which can also write, insert and delete bytes and
    ''' track changes, this one only reads back the bytes it was given.
    ''' </summary>
    Public Class DynamicByteProvider
        Implements IByteProvider

        Private ReadOnly _bytes As List(Of Byte)

        Public Sub New(data As Byte())
            _bytes = New List(Of Byte)(data)
        End Sub

        Public ReadOnly Property Length As Long Implements IByteProvider.Length
            Get
                Return _bytes.Count
            End Get
        End Property

        Public Function ReadByte(index As Long) As Byte Implements IByteProvider.ReadByte
            Return _bytes(CInt(index))
        End Function
    End Class

    Public Class HexBox
        Inherits Control

        Private Const Gap As Integer = 4

        Private ReadOnly _scroll As New VScrollBar()
        Private _provider As IByteProvider
        Private _bytesPerLine As Integer = 16
        Private _useFixedBytesPerLine As Boolean
        Private _columnInfoVisible As Boolean
        Private _lineInfoVisible As Boolean
        Private _stringViewVisible As Boolean
        Private _borderStyle As BorderStyle = BorderStyle.Fixed3D
        ''' <summary>
        ''' The selection is kept private here, unlike the library's HexBox, which exposes
        ''' SelectionStart and SelectionLength as public properties and raises events when they
        ''' change.
        ''' </summary>
        Private _selectionStart As Long
        Private _selectionLength As Long
        Private _anchor As Long = -1
        Private _charWidth As Single
        Private _lineHeight As Integer

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            MyBase.BackColor = SystemColors.Window
            Font = New Font(FontFamily.GenericMonospace, 9.0F)
            Padding = New Padding(2)
            _scroll.Dock = DockStyle.Right
            _scroll.Visible = False
            AddHandler _scroll.ValueChanged, Sub(sender As Object, e As EventArgs) Invalidate()
            Controls.Add(_scroll)
        End Sub

#Region "Properties"

        Public Property ByteProvider As IByteProvider
            Get
                Return _provider
            End Get
            Set(value As IByteProvider)
                _provider = value
                _selectionStart = 0
                _selectionLength = 0
                _anchor = -1
                _scroll.Value = 0
                UpdateView()
            End Set
        End Property

        ''' <summary>Bytes on a line when UseFixedBytesPerLine is set; else as many as fit.</summary>
        Public Property BytesPerLine As Integer
            Get
                Return _bytesPerLine
            End Get
            Set(value As Integer)
                _bytesPerLine = Math.Max(1, value)
                UpdateView()
            End Set
        End Property

        Public Property UseFixedBytesPerLine As Boolean
            Get
                Return _useFixedBytesPerLine
            End Get
            Set(value As Boolean)
                _useFixedBytesPerLine = value
                UpdateView()
            End Set
        End Property

        ''' <summary>Shows the header of byte numbers in a line.</summary>
        Public Property ColumnInfoVisible As Boolean
            Get
                Return _columnInfoVisible
            End Get
            Set(value As Boolean)
                _columnInfoVisible = value
                UpdateView()
            End Set
        End Property

        ''' <summary>Shows the offset of each line.</summary>
        Public Property LineInfoVisible As Boolean
            Get
                Return _lineInfoVisible
            End Get
            Set(value As Boolean)
                _lineInfoVisible = value
                UpdateView()
            End Set
        End Property

        ''' <summary>Shows the bytes as text beside the hex.</summary>
        Public Property StringViewVisible As Boolean
            Get
                Return _stringViewVisible
            End Get
            Set(value As Boolean)
                _stringViewVisible = value
                UpdateView()
            End Set
        End Property

        Public Property VScrollBarVisible As Boolean
            Get
                Return _scroll.Visible
            End Get
            Set(value As Boolean)
                _scroll.Visible = value
                UpdateView()
            End Set
        End Property

        Public Property BorderStyle As BorderStyle
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyle)
                _borderStyle = value
                Padding = New Padding(If(value = BorderStyle.None, 0, 2))
                UpdateView()
            End Set
        End Property

        Public Property [ReadOnly] As Boolean

        ''' <summary>An empty colour gives the window colour.</summary>
        Public Overrides Property BackColor As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(value As Color)
                MyBase.BackColor = If(value.IsEmpty, SystemColors.Window, value)
            End Set
        End Property

        ' An empty colour below stands for the colour named in its fallback when painting.
        Public Property BackColorDisabled As Color
        Public Property InfoForeColor As Color
        Public Property SelectionBackColor As Color
        Public Property SelectionForeColor As Color
        Public Property ShadowSelectionColor As Color

#End Region

#Region "Selection and copy"

        Public Sub SelectAll()
            If _provider Is Nothing Then Return
            _selectionStart = 0
            _selectionLength = _provider.Length
            Invalidate()
        End Sub

        ''' <summary>Puts the selected bytes on the clipboard, as binary data and as their text.</summary>
        Public Sub Copy()
            Dim bytes As Byte() = GetSelectedBytes()
            If bytes.Length = 0 Then Return
            Dim data As New DataObject()
            data.SetData("BinaryData", New MemoryStream(bytes))
            data.SetData(DataFormats.Text, ToText(bytes))
            Clipboard.SetDataObject(data, True)
        End Sub

        ''' <summary>Puts the selected bytes on the clipboard as hex text, e.g. "4D 5A 90".</summary>
        Public Sub CopyHex()
            Dim bytes As Byte() = GetSelectedBytes()
            If bytes.Length = 0 Then Return
            Clipboard.SetText(ToHex(bytes))
        End Sub

        Private Function GetSelectedBytes() As Byte()
            If _provider Is Nothing OrElse _selectionLength <= 0 Then Return New Byte() {}
            Dim bytes(CInt(_selectionLength) - 1) As Byte
            For i As Integer = 0 To bytes.Length - 1
                bytes(i) = _provider.ReadByte(_selectionStart + i)
            Next
            Return bytes
        End Function

        Private Shared Function ToHex(bytes As IEnumerable(Of Byte)) As String
            Return String.Join(" ", bytes.Select(Function(b) b.ToString("X2")))
        End Function

        ''' <summary>The bytes as text: printable ASCII as is, anything else as a dot.</summary>
        Private Shared Function ToText(bytes As IEnumerable(Of Byte)) As String
            Dim text As New StringBuilder()
            For Each b As Byte In bytes
                text.Append(If(b >= 32 AndAlso b < 127, ChrW(b), "."c))
            Next
            Return text.ToString()
        End Function

#End Region

#Region "Layout"

        ''' <summary>The client area inside the border.</summary>
        Private ReadOnly Property Area As Rectangle
            Get
                Dim inset As Integer = If(_borderStyle = BorderStyle.None, 0, 2)
                Return Rectangle.Inflate(ClientRectangle, -inset, -inset)
            End Get
        End Property

        Private ReadOnly Property LineBytes As Integer
            Get
                If _useFixedBytesPerLine Then Return _bytesPerLine
                Dim perByte As Single = _charWidth * If(_stringViewVisible, 4, 3)
                Dim room As Single = ContentWidth() - HexLeft() - 2 * _charWidth
                Return Math.Max(1, CInt(Math.Floor(room / perByte)))
            End Get
        End Property

        Private Function ContentWidth() As Single
            Return Area.Width - If(_scroll.Visible, _scroll.Width, 0)
        End Function

        Private Function HexLeft() As Single
            Return Area.X + Gap + If(_lineInfoVisible, 10 * _charWidth, 0)
        End Function

        Private Function TextLeft() As Single
            Return HexLeft() + (LineBytes * 3 + 1) * _charWidth
        End Function

        Private Function FirstRowY() As Integer
            Return Area.Y + Gap + If(_columnInfoVisible, _lineHeight + 4, 0)
        End Function

        Private Function VisibleLines() As Integer
            Return Math.Max(1, (Area.Bottom - FirstRowY()) \ Math.Max(1, _lineHeight))
        End Function

        Private Sub UpdateView()
            Using image As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(image)
                Dim sample As New String("0"c, 64)
                _charWidth = g.MeasureString(sample, Font, PointF.Empty, StringFormat.GenericTypographic).Width / 64
            End Using
            _lineHeight = Font.Height
            Dim lines As Long = If(_provider Is Nothing, 0, (_provider.Length + LineBytes - 1) \ LineBytes)
            _scroll.Minimum = 0
            _scroll.LargeChange = VisibleLines()
            _scroll.Maximum = CInt(Math.Max(0, lines - 1))
            Invalidate()
        End Sub

        Protected Overrides Sub OnFontChanged(e As EventArgs)
            MyBase.OnFontChanged(e)
            UpdateView()
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            UpdateView()
        End Sub

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.Clear(If(Enabled, BackColor, Pick(BackColorDisabled, SystemColors.Control)))
            Select Case _borderStyle
                Case BorderStyle.Fixed3D
                    ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.Sunken)
                Case BorderStyle.FixedSingle
                    ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.WindowFrame, ButtonBorderStyle.Solid)
            End Select

            Dim format As StringFormat = StringFormat.GenericTypographic
            Dim perLine As Integer = LineBytes
            Using fore As New SolidBrush(Pick(ForeColor, SystemColors.WindowText)),
                  info As New SolidBrush(Pick(InfoForeColor, Color.Gray)),
                  selFore As New SolidBrush(Pick(SelectionForeColor, SystemColors.HighlightText)),
                  selBack As New SolidBrush(Pick(SelectionBackColor, SystemColors.Highlight)),
                  shadow As New SolidBrush(Pick(ShadowSelectionColor, Color.FromArgb(100, 60, 188, 255)))

                If _columnInfoVisible Then
                    Dim header As String = String.Join(" ", Enumerable.Range(0, perLine).Select(Function(i) (i And &HFF).ToString("X2")))
                    g.DrawString(header, Font, info, HexLeft(), Area.Y + Gap, format)
                End If
                If _provider Is Nothing Then
                    MyBase.OnPaint(e)
                    Return
                End If

                Dim firstLine As Long = _scroll.Value
                For row As Integer = 0 To VisibleLines()
                    Dim start As Long = (firstLine + row) * perLine
                    If start >= _provider.Length Then Exit For
                    Dim count As Integer = CInt(Math.Min(perLine, _provider.Length - start))
                    Dim bytes(count - 1) As Byte
                    For i As Integer = 0 To count - 1
                        bytes(i) = _provider.ReadByte(start + i)
                    Next
                    Dim y As Single = FirstRowY() + row * _lineHeight
                    If _lineInfoVisible Then
                        g.DrawString(start.ToString("X8"), Font, info, Area.X + Gap, y, format)
                    End If

                    ' The selected part of this line: bytes from selFrom up to selTo.
                    Dim selFrom As Integer = CInt(Math.Max(0, Math.Min(count, _selectionStart - start)))
                    Dim selTo As Integer = CInt(Math.Max(0, Math.Min(count, _selectionStart + _selectionLength - start)))
                    Dim hex As String = ToHex(bytes)
                    Dim text As String = ToText(bytes)
                    DrawPart(g, hex, 0, selFrom * 3, HexLeft(), y, fore)
                    DrawPart(g, hex, selTo * 3, hex.Length - selTo * 3, HexLeft() + selTo * 3 * _charWidth, y, fore)
                    If _stringViewVisible Then
                        DrawPart(g, text, 0, selFrom, TextLeft(), y, fore)
                        DrawPart(g, text, selTo, text.Length - selTo, TextLeft() + selTo * _charWidth, y, fore)
                    End If
                    If selTo > selFrom Then
                        Dim hexX As Single = HexLeft() + selFrom * 3 * _charWidth
                        Dim hexWidth As Single = ((selTo - selFrom) * 3 - 1) * _charWidth
                        Dim textX As Single = TextLeft() + selFrom * _charWidth
                        Dim textWidth As Single = (selTo - selFrom) * _charWidth
                        ' Without the focus the selection is only shaded.
                        Dim back As Brush = If(Focused, selBack, shadow)
                        Dim textBrush As Brush = If(Focused, selFore, fore)
                        g.FillRectangle(back, hexX, y, hexWidth, _lineHeight)
                        DrawPart(g, hex, selFrom * 3, (selTo - selFrom) * 3 - 1, hexX, y, textBrush)
                        If _stringViewVisible Then
                            g.FillRectangle(back, textX, y, textWidth, _lineHeight)
                            DrawPart(g, text, selFrom, selTo - selFrom, textX, y, textBrush)
                        End If
                    End If
                Next
            End Using
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawPart(g As Graphics, line As String, from As Integer, length As Integer, x As Single, y As Single, brush As Brush)
            If length > 0 Then
                g.DrawString(line.Substring(from, length), Font, brush, x, y, StringFormat.GenericTypographic)
            End If
        End Sub

        Private Shared Function Pick(color As Color, fallback As Color) As Color
            Return If(color.IsEmpty, fallback, color)
        End Function

#End Region

#Region "Mouse and keys"

        ''' <summary>The byte under the point, in the hex or the text column, or -1.</summary>
        Private Function ByteAt(p As Point) As Long
            If _provider Is Nothing OrElse _provider.Length = 0 OrElse _charWidth <= 0 Then Return -1
            Dim perLine As Integer = LineBytes
            Dim row As Long = _scroll.Value + Math.Max(0, (p.Y - FirstRowY()) \ Math.Max(1, _lineHeight))
            Dim column As Integer
            If _stringViewVisible AndAlso p.X >= TextLeft() Then
                column = CInt(Math.Floor((p.X - TextLeft()) / _charWidth))
            Else
                column = CInt(Math.Floor((p.X - HexLeft()) / (3 * _charWidth)))
            End If
            column = Math.Max(0, Math.Min(perLine - 1, column))
            Return Math.Min(_provider.Length - 1, row * perLine + column)
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            If e.Button <> MouseButtons.Left Then Return
            _anchor = ByteAt(e.Location)
            _selectionStart = Math.Max(0, _anchor)
            _selectionLength = 0
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If e.Button <> MouseButtons.Left OrElse _anchor < 0 Then Return
            Dim index As Long = ByteAt(e.Location)
            If index < 0 Then Return
            _selectionStart = Math.Min(_anchor, index)
            _selectionLength = Math.Abs(index - _anchor) + 1
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            ScrollTo(_scroll.Value - Math.Sign(e.Delta) * 3)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            Invalidate()
        End Sub

        ''' <summary>
        ''' Only Ctrl+C and Ctrl+A are handled in this stub, unlike the library's control, which
        ''' also moves its caret with the arrow, page, Home and End keys.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            Select Case e.KeyData
                Case Keys.Control Or Keys.C
                    Copy()
                Case Keys.Control Or Keys.A
                    SelectAll()
            End Select
        End Sub

        Private Sub ScrollTo(line As Integer)
            Dim last As Integer = Math.Max(0, _scroll.Maximum - _scroll.LargeChange + 1)
            _scroll.Value = Math.Max(0, Math.Min(last, line))
        End Sub

#End Region

    End Class

End Namespace
