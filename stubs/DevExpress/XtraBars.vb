' Stand-in for DevExpress WinForms (not available here): bars, menus and their items, shown as
' WinForms tool strips. A bar item is a clickable menu or toolbar entry that raises ItemClick.
' Customization and skin palettes are not rebuilt: those settings keep their values only.
Imports System.ComponentModel

Namespace DevExpress.XtraBars

    Public Enum BarDockStyle
        None
        Top
        Bottom
        Left
        Right
        Standalone
    End Enum

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As BarItem
    End Class

    Public Delegate Sub ItemClickEventHandler(sender As Object, e As ItemClickEventArgs)

    ''' <summary>The entries of a bar, sub-menu or popup menu.</summary>
    Friend Class BarLinks
        Inherits List(Of BarItem)

        ''' <summary>Replaces the strip items in target with one for each entry.</summary>
        Friend Sub FillInto(target As ToolStripItemCollection, inMenu As Boolean)
            For Each old As ToolStripItem In target.Cast(Of ToolStripItem)().ToList()
                old.Dispose()
            Next
            target.Clear()
            For Each item As BarItem In Me
                target.Add(item.CreateLink(inMenu))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' An entry that can stand on several bars and menus at once. Each place gets its own strip
    ''' item; Caption and Enabled are handed on to all of them.
    ''' </summary>
    Public MustInherit Class BarItem
        Inherits Component

        Private ReadOnly _links As New List(Of ToolStripItem)
        Private _caption As String = String.Empty
        Private _enabled As Boolean = True

        Public Event ItemClick As ItemClickEventHandler

        Public Property Name As String

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                UpdateLinks()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                UpdateLinks()
            End Set
        End Property

        ''' <summary>The strip items now showing this entry.</summary>
        Protected ReadOnly Property Links As List(Of ToolStripItem)
            Get
                _links.RemoveAll(Function(l) l.IsDisposed)
                Return _links
            End Get
        End Property

        ''' <summary>Makes a strip item for this entry, for a menu or for a bar.</summary>
        Friend Function CreateLink(inMenu As Boolean) As ToolStripItem
            Dim link As ToolStripItem = CreateStripItem(inMenu)
            link.Text = _caption
            link.Enabled = _enabled
            AddHandler link.Click, AddressOf OnLinkClick
            _links.Add(link)
            Return link
        End Function

        Protected MustOverride Function CreateStripItem(inMenu As Boolean) As ToolStripItem

        Private Sub OnLinkClick(sender As Object, e As EventArgs)
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me))
        End Sub

        Private Sub UpdateLinks()
            For Each link As ToolStripItem In Links
                link.Text = _caption
                link.Enabled = _enabled
            Next
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem

        Protected Overrides Function CreateStripItem(inMenu As Boolean) As ToolStripItem
            If inMenu Then
                Return New ToolStripMenuItem()
            End If
            Return New ToolStripButton()
        End Function
    End Class

    ''' <summary>Text on a bar, such as the status line.</summary>
    Public Class BarStaticItem
        Inherits BarItem

        Protected Overrides Function CreateStripItem(inMenu As Boolean) As ToolStripItem
            Return New ToolStripStatusLabel()
        End Function
    End Class

    ''' <summary>An entry that opens a sub-menu of the items added to it.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Private ReadOnly _entries As New BarLinks

        Public Sub AddItems(items As BarItem())
            _entries.AddRange(items)
            RefillLinks()
        End Sub

        Protected Overrides Function CreateStripItem(inMenu As Boolean) As ToolStripItem
            Dim item As ToolStripDropDownItem
            If inMenu Then
                item = New ToolStripMenuItem()
            Else
                item = New ToolStripDropDownButton()
            End If
            _entries.FillInto(item.DropDownItems, True)
            Return item
        End Function

        Private Sub RefillLinks()
            For Each item As ToolStripDropDownItem In Links.OfType(Of ToolStripDropDownItem)()
                _entries.FillInto(item.DropDownItems, True)
            Next
        End Sub
    End Class

    ''' <summary>Skin palettes are not rebuilt: the entry shows and can be clicked, and offers none.</summary>
    Public Class SkinPaletteDropDownButtonItem
        Inherits BarButtonItem
    End Class

    ''' <summary>A context menu of the items added to it; BarManager.SetPopupContextMenu attaches it to a control.</summary>
    Public Class PopupMenu
        Inherits Component

        Private ReadOnly _entries As New BarLinks
        Friend ReadOnly Strip As New ContextMenuStrip()

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Property Name As String
        Public Property Manager As BarManager

        Public Sub AddItems(items As BarItem())
            _entries.AddRange(items)
            RefillLinks()
        End Sub

        Private Sub RefillLinks()
            _entries.FillInto(Strip.Items, True)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Strip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>A bar of entries. BarManager shows it as a menu strip (its MainMenu), a status
    ''' strip (its StatusBar) or a tool strip, docked at the bottom when its DockStyle says so, else
    ''' at the top.</summary>
    Public Class Bar
        Private ReadOnly _entries As New BarLinks
        Private _strip As ToolStrip

        Public Property BarName As String
        Public Property Text As String
        Public Property DockStyle As BarDockStyle = BarDockStyle.Top

        Public Sub AddItem(item As BarItem)
            AddItems(New BarItem() {item})
        End Sub

        Public Sub AddItems(items As BarItem())
            _entries.AddRange(items)
            RefillLinks()
        End Sub

        Friend Sub Attach(strip As ToolStrip)
            _strip = strip
            RefillLinks()
        End Sub

        Private Sub RefillLinks()
            If _strip IsNot Nothing Then
                _entries.FillInto(_strip.Items, TypeOf _strip Is MenuStrip)
            End If
        End Sub
    End Class

    ''' <summary>The strip of the form's side where the bars of that side are docked.</summary>
    Public Class BarDockControl
        Inherits Control

        Public Property Manager As BarManager

        ''' <summary>Fits its height to the bars in it.</summary>
        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Height = Controls.Cast(Of Control)().Sum(Function(c) c.Height)
        End Sub
    End Class

    ''' <summary>
    ''' Owns a form's bars and items. When its initialization ends it puts each bar in the dock
    ''' control of the bar's edge (or on the form), first bar outermost.
    ''' </summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property Bars As New List(Of Bar)
        Public ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property DockControls As New List(Of BarDockControl)
        Public Property Form As Control
        Public Property MainMenu As Bar
        Public Property StatusBar As Bar

        ''' <summary>Kept only.</summary>
        Public Property AllowCustomization As Boolean = True

        ''' <summary>Kept only.</summary>
        Public Property AllowQuickCustomization As Boolean = True

        ''' <summary>Shows the popup menu when the control is right-clicked.</summary>
        Public Sub SetPopupContextMenu(control As Control, menu As PopupMenu)
            control.ContextMenuStrip = If(menu Is Nothing, Nothing, menu.Strip)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each bar As Bar In Bars
                PlaceBar(bar)
            Next
        End Sub

        Private Sub PlaceBar(bar As Bar)
            Dim strip As ToolStrip
            If bar Is MainMenu Then
                strip = New MenuStrip()
            ElseIf bar Is StatusBar Then
                strip = New StatusStrip()
            Else
                strip = New ToolStrip()
            End If
            strip.Dock = If(bar.DockStyle = BarDockStyle.Bottom, DockStyle.Bottom, DockStyle.Top)
            ' A bar keeps its height when it holds no text, as the status bar may.
            strip.MinimumSize = New Size(0, 22)
            bar.Attach(strip)

            Dim host As Control = DockControls.FirstOrDefault(Function(d) d.Dock = strip.Dock)
            If host Is Nothing Then host = Form
            If host Is Nothing Then Return
            host.Controls.Add(strip)
            ' Docking lays out the last child first, so the newest strip goes innermost.
            host.Controls.SetChildIndex(strip, 0)
        End Sub
    End Class

End Namespace
