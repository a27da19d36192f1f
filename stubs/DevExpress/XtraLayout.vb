' Stand-in for DevExpress WinForms (not available here): the layout control. It puts the control of
' each item of its root group in the item's designed place, with the item's text to its left, and
' shares any width or height it gains among the items that may grow. Nested groups, customization
' and skins are not rebuilt.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraLayout.Utils

Namespace DevExpress.XtraLayout

    Public Enum SizeConstraintsType
        [Default]
        Custom
        SupportHorzAlignment
    End Enum

    ''' <summary>A place in a layout group, at Location and of Size in the group's client area.</summary>
    Public MustInherit Class BaseLayoutItem
        Implements ISupportInitialize

        Private _visibility As LayoutVisibility

        Public Property Name As String
        Public Property Text As String = String.Empty
        Public Property TextVisible As Boolean = True
        Public Property TextSize As Size
        Public Property Location As Point
        Public Property Size As Size
        Public Property MinSize As Size
        Public Property MaxSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType

        Public Property Visibility As LayoutVisibility
            Get
                Return _visibility
            End Get
            Set(value As LayoutVisibility)
                _visibility = value
                OnVisibilityChanged()
            End Set
        End Property

        Protected Overridable Sub OnVisibilityChanged()
        End Sub

        Friend ReadOnly Property IsShown As Boolean
            Get
                Return _visibility = LayoutVisibility.Always OrElse _visibility = LayoutVisibility.OnlyInRuntime
            End Get
        End Property

        ''' <summary>
        ''' Whether the item takes a share of gained width (horizontal) or height: never when hidden;
        ''' with Custom constraints when its MaxSize leaves room; else always, but for the height of
        ''' one-line editors.
        ''' </summary>
        Friend Function Grows(horizontal As Boolean) As Boolean
            If Not IsShown Then Return False
            Dim max As Integer = If(horizontal, MaxSize.Width, MaxSize.Height)
            Dim min As Integer = If(horizontal, MinSize.Width, MinSize.Height)
            If SizeConstraintsType = SizeConstraintsType.Custom Then
                Return max = 0 OrElse max > min
            End If
            Return horizontal OrElse Not HasFixedHeight()
        End Function

        Protected Overridable Function HasFixedHeight() As Boolean
            Return False
        End Function

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem

        Public Property AllowHotTrack As Boolean = True
    End Class

    ''' <summary>Holds one control. Visibility Never hides it, and Enabled is handed on to it.</summary>
    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Private _control As Control
        Private _enabled As Boolean = True

        Public Property Control As Control
            Get
                Return _control
            End Get
            Set(value As Control)
                _control = value
                OnVisibilityChanged()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                If _control IsNot Nothing Then _control.Enabled = value
            End Set
        End Property

        Protected Overrides Sub OnVisibilityChanged()
            If _control IsNot Nothing Then
                _control.Visible = IsShown
                If _control.Parent IsNot Nothing Then _control.Parent.PerformLayout()
            End If
        End Sub

        Protected Overrides Function HasFixedHeight() As Boolean
            Dim box As TextBoxBase = TryCast(_control, TextBoxBase)
            If box IsNot Nothing Then Return Not box.Multiline
            Return TypeOf _control Is ComboBox OrElse TypeOf _control Is UpDownBase OrElse TypeOf _control Is ButtonBase OrElse
                TypeOf _control Is TrackBar OrElse TypeOf _control Is ProgressBar OrElse TypeOf _control Is Label
        End Function
    End Class

    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public Property Padding As New Utils.Padding(10, 10, 10, 10)
        Public Property GroupBordersVisible As Boolean = True
        Public Property EnableIndentsWithoutBorders As DefaultBoolean
    End Class

    Public Class LayoutControl
        Inherits Control
        Implements ISupportInitialize, XtraEditors.IStyleController

        Private ReadOnly _texts As New List(Of KeyValuePair(Of String, Rectangle))
        Private _arranging As Boolean

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        ''' <summary>Kept only.</summary>
        Public Property AllowCustomization As Boolean = True

        Public Property Root As LayoutControlGroup

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            PerformLayout()
        End Sub

        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            MyBase.OnHandleCreated(e)
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            ' Moving the controls lays this control out again; that pass is skipped.
            If _arranging Then Return
            MyBase.OnLayout(e)
            If Root Is Nothing Then Return
            _arranging = True
            SuspendLayout()
            Try
                _texts.Clear()
                Arrange()
            Finally
                ResumeLayout(False)
                _arranging = False
            End Try
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each text As KeyValuePair(Of String, Rectangle) In _texts
                TextRenderer.DrawText(e.Graphics, text.Key, Font, text.Value, ForeColor,
                                      TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            Next
        End Sub

        ''' <summary>Places the root group's items in the client area less the group's padding.</summary>
        Private Sub Arrange()
            Dim pad As Utils.Padding = Root.Padding
            Dim items As List(Of BaseLayoutItem) = Root.Items
            ' The designed size: the root's Size, else that of its items.
            Dim design As Size = Root.Size
            If design.IsEmpty Then
                design = New Size(items.Select(Function(i) i.Location.X + i.Size.Width).DefaultIfEmpty().Max() + pad.Left + pad.Right,
                                  items.Select(Function(i) i.Location.Y + i.Size.Height).DefaultIfEmpty().Max() + pad.Top + pad.Bottom)
            End If
            Dim dx As Integer = ClientSize.Width - design.Width
            Dim dy As Integer = ClientSize.Height - design.Height
            ' Texts share one width, the widest of those with no TextSize of their own.
            Dim textWidth As Integer = items.OfType(Of LayoutControlItem)().Where(Function(i) HasText(i) AndAlso i.TextSize.Width = 0).
                Select(Function(i) TextRenderer.MeasureText(i.Text, Font).Width).DefaultIfEmpty().Max()

            For Each item As LayoutControlItem In items.OfType(Of LayoutControlItem)()
                Dim x As Point = Stretch(item, items, dx, True)
                Dim y As Point = Stretch(item, items, dy, False)
                Place(item, New Rectangle(pad.Left + x.X, pad.Top + y.X, x.Y, y.Y), textWidth)
            Next
        End Sub

        ''' <summary>
        ''' The item's new start and length (as X and Y) along one axis when the layout gains extra
        ''' pixels: a line across the item's middle meets a row of items, and the extra is shared
        ''' among those of them that grow, in proportion to their designed length.
        ''' </summary>
        Private Shared Function Stretch(item As BaseLayoutItem, items As List(Of BaseLayoutItem), extra As Integer, horizontal As Boolean) As Point
            Dim start As Integer = If(horizontal, item.Location.X, item.Location.Y)
            Dim length As Integer = If(horizontal, item.Size.Width, item.Size.Height)
            Dim middle As Integer = If(horizontal, item.Location.Y + item.Size.Height \ 2, item.Location.X + item.Size.Width \ 2)
            Dim total As Integer = 0
            Dim before As Integer = 0
            For Each other As BaseLayoutItem In items
                Dim across As Integer = If(horizontal, other.Location.Y, other.Location.X)
                Dim acrossLength As Integer = If(horizontal, other.Size.Height, other.Size.Width)
                If middle >= across AndAlso middle < across + acrossLength AndAlso other.Grows(horizontal) Then
                    Dim otherLength As Integer = If(horizontal, other.Size.Width, other.Size.Height)
                    total += otherLength
                    If If(horizontal, other.Location.X, other.Location.Y) < start Then before += otherLength
                End If
            Next
            If total = 0 Then Return New Point(start, length)
            Dim own As Integer = If(item.Grows(horizontal), length, 0)
            Dim newStart As Integer = start + CInt(extra * CDbl(before) / total)
            Dim newEnd As Integer = start + length + CInt(extra * CDbl(before + own) / total)
            Return New Point(newStart, Math.Max(0, newEnd - newStart))
        End Function

        ''' <summary>The control fills the cell less 2 pixels a side and the text; a control of
        ''' fixed height is centred in it.</summary>
        Private Sub Place(item As LayoutControlItem, cell As Rectangle, textWidth As Integer)
            Dim control As Control = item.Control
            If control Is Nothing Then Return
            Dim inner As Rectangle = Rectangle.Inflate(cell, -2, -2)
            If HasText(item) Then
                Dim width As Integer = If(item.TextSize.Width > 0, item.TextSize.Width, textWidth)
                If item.IsShown Then
                    _texts.Add(New KeyValuePair(Of String, Rectangle)(item.Text, New Rectangle(inner.X, inner.Y, width, inner.Height)))
                End If
                inner.X += width + 5
                inner.Width = Math.Max(0, inner.Width - width - 5)
            End If
            control.Bounds = inner
            If control.Height <> inner.Height Then
                control.Top = inner.Top + (inner.Height - control.Height) \ 2
            End If
        End Sub

        Private Shared Function HasText(item As LayoutControlItem) As Boolean
            Return item.TextVisible AndAlso Not String.IsNullOrEmpty(item.Text)
        End Function

    End Class

End Namespace

Namespace DevExpress.XtraLayout.Utils

    Public Enum LayoutVisibility
        Always
        Never
        OnlyInCustomization
        OnlyInRuntime
    End Enum

    ''' <summary>Padding, given in the order left, right, top, bottom.</summary>
    Public Structure Padding
        Public Sub New(left As Integer, right As Integer, top As Integer, bottom As Integer)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub

        Public ReadOnly Property Left As Integer
        Public ReadOnly Property Right As Integer
        Public ReadOnly Property Top As Integer
        Public ReadOnly Property Bottom As Integer
    End Structure

End Namespace
