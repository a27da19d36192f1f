' Stand-in for DevExpress WinForms (not available here): the tree list, shown as a WinForms list view
' in details view. It lists its nodes, all expanded with each level indented, or the rows of its
' DataSource, with a cell for each visible column. Filtering, editing and state images are not
' rebuilt: those settings keep their values only.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes

Namespace DevExpress.XtraTreeList

    Public Enum ShowFilterPanelMode
        [Default]
        ShowAlways
        Never
    End Enum

    Public Enum DrawFocusRectStyle
        None
        RowFocus
        CellFocus
        RowFullFocus
    End Enum

    Public Class TreeListOptionsBehavior
        Public Property Editable As Boolean = True
        Public Property [ReadOnly] As Boolean
    End Class

    Public Class TreeListOptionsView
        Public Property ShowFilterPanelMode As ShowFilterPanelMode
        Public Property FocusRectStyle As DrawFocusRectStyle = DrawFocusRectStyle.CellFocus
        Public Property ShowHorzLines As Boolean = True
        Public Property ShowVertLines As Boolean = True
        Public Property ShowIndentAsRowStyle As Boolean
        Public Property ShowIndicator As Boolean = True
    End Class

    Public Class TreeListOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    Public Class GetStateImageEventArgs
        Inherits EventArgs

        Public Sub New(node As TreeListNode)
            Me.Node = node
        End Sub

        Public ReadOnly Property Node As TreeListNode
    End Class

    Public Delegate Sub GetStateImageEventHandler(sender As Object, e As GetStateImageEventArgs)

    Public Class TreeList
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly _view As New ListView()
        Private _updating As Integer
        Private _dataSource As Object

        ''' <summary>Raised for each node as the list is filled, so its StateImageIndex can be set.</summary>
        Public Event GetStateImage As GetStateImageEventHandler

        Public Sub New()
            Nodes = New TreeListNodes(Me)
            _view.View = View.Details
            _view.FullRowSelect = True
            _view.HideSelection = False
            _view.MultiSelect = False
            _view.HeaderStyle = ColumnHeaderStyle.Nonclickable
            _view.Dock = DockStyle.Fill
            AddHandler _view.Resize, AddressOf FitLastColumn
            Controls.Add(_view)
        End Sub

        Public ReadOnly Property Columns As New List(Of TreeListColumn)
        Public ReadOnly Property Nodes As TreeListNodes
        Public ReadOnly Property OptionsBehavior As New TreeListOptionsBehavior
        Public ReadOnly Property OptionsView As New TreeListOptionsView
        Public ReadOnly Property OptionsSelection As New TreeListOptionsSelection
        ''' <summary>
        ''' Kept only. The list view's header and row heights do not follow ColumnPanelRowHeight or
        ''' RowHeight, as the DevExpress tree list's do.
        ''' </summary>
        Public Property ColumnPanelRowHeight As Integer = -1
        Public Property RowHeight As Integer = -1
        Public Property StateImageList As Object
        Public Property MenuManager As Object

        ''' <summary>A list of rows; each becomes a node, ordered by the first column with a SortOrder.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                If TypeOf _dataSource Is IBindingList Then
                    RemoveHandler DirectCast(_dataSource, IBindingList).ListChanged, AddressOf OnListChanged
                End If
                _dataSource = value
                If TypeOf _dataSource Is IBindingList Then
                    AddHandler DirectCast(_dataSource, IBindingList).ListChanged, AddressOf OnListChanged
                End If
                LoadData()
            End Set
        End Property

        ''' <summary>
        ''' Read-only here, where DevExpress also lets it be set; SetFocusedNode is the only way to
        ''' move the focus in this stub.
        ''' </summary>
        Public ReadOnly Property FocusedNode As TreeListNode
            Get
                If _view.SelectedItems.Count = 0 Then Return Nothing
                Return DirectCast(_view.SelectedItems(0).Tag, TreeListNode)
            End Get
        End Property

        Public Function AppendNode(nodeData As Object, parentNode As TreeListNode) As TreeListNode
            ' The nodeData argument is ignored, so the new node's cells start empty, whereas
            ' DevExpress fills them from it. The node has no row either, so GetValue gives only
            ' what SetValue stores on it.
            Dim node As New TreeListNode(Me, Nothing, If(parentNode Is Nothing, 0, parentNode.Level + 1))
            If parentNode Is Nothing Then
                Nodes.Add(node)
            Else
                parentNode.Nodes.Add(node)
            End If
            RefreshView()
            Return node
        End Function

        Public Sub SetFocusedNode(node As TreeListNode)
            For Each item As ListViewItem In _view.Items
                If item.Tag Is node Then
                    item.Selected = True
                    item.Focused = True
                    item.EnsureVisible()
                End If
            Next
        End Sub

        ''' <summary>The node at that row of the list, or Nothing.</summary>
        Public Function GetNodeByVisibleIndex(index As Integer) As TreeListNode
            If index < 0 OrElse index >= _view.Items.Count Then Return Nothing
            Return DirectCast(_view.Items(index).Tag, TreeListNode)
        End Function

        ''' <summary>The DataSource row the node shows, or Nothing.</summary>
        Public Function GetDataRecordByNode(node As TreeListNode) As Object
            Return If(node Is Nothing, Nothing, node.Record)
        End Function

        ''' <summary>There is no auto-filter row, so no node is one.</summary>
        Public Function IsAutoFilterNode(node As TreeListNode) As Boolean
            Return False
        End Function

        ''' <summary>Every node is always shown expanded.</summary>
        Public Sub ExpandAll()
        End Sub

        Public Sub BeginUpdate()
            _updating += 1
        End Sub

        Public Sub EndUpdate()
            _updating -= 1
            RefreshView()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            BeginUpdate()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            EndUpdate()
        End Sub

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            LoadData()
        End Sub

        Private Sub LoadData()
            Dim rows As New List(Of TreeListNode)
            Dim list As IEnumerable = TryCast(_dataSource, IEnumerable)
            If list IsNot Nothing Then
                For Each row As Object In list
                    ' Every row becomes a root node, so no parent-child tree is built from key and
                    ' parent fields as in DevExpress.
                    rows.Add(New TreeListNode(Me, row, 0))
                Next
            End If
            ' Only the first column with a SortOrder sorts the rows, and nodes added by AppendNode
            ' are not sorted at all; DevExpress sorts by each sorted column in turn.
            Dim sortColumn As TreeListColumn = Columns.FirstOrDefault(Function(c) c.SortOrder <> SortOrder.None)
            If sortColumn IsNot Nothing Then
                rows = rows.OrderBy(Function(n) n.GetValue(sortColumn), Comparer(Of Object).Default).ToList()
                If sortColumn.SortOrder = SortOrder.Descending Then rows.Reverse()
            End If
            BeginUpdate()
            Nodes.Clear()
            rows.ForEach(AddressOf Nodes.Add)
            EndUpdate()
        End Sub

        Friend Sub RefreshView()
            If _updating > 0 Then Return
            Dim shown As List(Of TreeListColumn) = Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex).ToList()
            _view.BeginUpdate()
            _view.Items.Clear()
            _view.Columns.Clear()
            For Each column As TreeListColumn In shown
                _view.Columns.Add(column.Caption, column.Width)
            Next
            If shown.Count > 0 Then AddRows(Nodes, shown)
            _view.EndUpdate()
            FitLastColumn(Nothing, EventArgs.Empty)
        End Sub

        Private Sub AddRows(nodes As TreeListNodes, shown As List(Of TreeListColumn))
            For Each node As TreeListNode In nodes
                RaiseEvent GetStateImage(Me, New GetStateImageEventArgs(node))
                Dim cells As String() = shown.Select(Function(c) Convert.ToString(node.GetValue(c))).ToArray()
                cells(0) = New String(" "c, 4 * node.Level) & cells(0)
                _view.Items.Add(New ListViewItem(cells) With {.Tag = node})
                AddRows(node.Nodes, shown)
            Next
        End Sub

        ''' <summary>The last column takes the width the others leave.</summary>
        Private Sub FitLastColumn(sender As Object, e As EventArgs)
            Dim count As Integer = _view.Columns.Count
            If count = 0 Then Return
            Dim others As Integer = 0
            For i As Integer = 0 To count - 2
                others += _view.Columns(i).Width
            Next
            _view.Columns(count - 1).Width = Math.Max(60, _view.ClientSize.Width - others)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Columns

    Public Class TreeListOptionsColumn
        Public Property AllowSize As Boolean = True
        Public Property FixedWidth As Boolean
        Public Property ShowInCustomizationForm As Boolean = True
    End Class

    Public Class TreeListOptionsColumnFilter
        Public Property AllowFilter As Boolean = True
    End Class

    ''' <summary>A column showing the FieldName property of each row, or the values set on nodes.</summary>
    Public Class TreeListColumn
        Public Property Name As String
        Public Property Caption As String = String.Empty
        Public Property FieldName As String = String.Empty
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer = 100
        ''' <summary>
        ''' Kept only, like OptionsColumn and AppearanceCell: the list view lets any column be
        ''' dragged narrower and draws its cells in its own style.
        ''' </summary>
        Public Property MinWidth As Integer
        Public Property SortOrder As SortOrder
        Public ReadOnly Property OptionsColumn As New TreeListOptionsColumn
        Public ReadOnly Property OptionsFilter As New TreeListOptionsColumnFilter
        Public ReadOnly Property AppearanceCell As New AppearanceObject(Nothing)
    End Class

End Namespace

Namespace DevExpress.XtraTreeList.Nodes

    Public Class TreeListNodes
        Inherits Collection(Of TreeListNode)

        Private ReadOnly _tree As TreeList

        Friend Sub New(tree As TreeList)
            _tree = tree
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            _tree.RefreshView()
        End Sub
    End Class

    Public Class TreeListNode
        Private ReadOnly _tree As TreeList
        Private ReadOnly _values As New Dictionary(Of TreeListColumn, Object)

        Friend Sub New(tree As TreeList, record As Object, level As Integer)
            _tree = tree
            Me.Record = record
            Me.Level = level
            Nodes = New TreeListNodes(tree)
        End Sub

        Friend ReadOnly Property Nodes As TreeListNodes
        Public Property StateImageIndex As Integer = -1
        Friend ReadOnly Property Record As Object
        Friend ReadOnly Property Level As Integer

        Public Sub SetValue(column As TreeListColumn, value As Object)
            ' The value stays on this node and hides the row's property from then on; unlike a
            ' bound DevExpress node, the row itself is not written.
            _values(column) = value
            _tree.RefreshView()
        End Sub

        ''' <summary>The value set for the column, else the row's property named by its FieldName.</summary>
        Friend Function GetValue(column As TreeListColumn) As Object
            Dim value As Object = Nothing
            If _values.TryGetValue(column, value) Then Return value
            If Record Is Nothing OrElse String.IsNullOrEmpty(column.FieldName) Then Return Nothing
            Dim field As PropertyDescriptor = TypeDescriptor.GetProperties(Record).Find(column.FieldName, True)
            Return If(field Is Nothing, Nothing, field.GetValue(Record))
        End Function
    End Class

End Namespace
