''' <summary>
''' Subclasses the ListView so the user can reorder rows by dragging or by calling the move methods,
''' and reports each move through the ItemMoved event. Each move clones the first selected item,
''' inserts the clone at its new position, removes the original and selects the clone. Dragging,
''' entering and dropping all do nothing while the drag flag is off. Callers subscribe through the
''' add and remove handler methods.
''' </summary>
Friend NotInheritable Class DraggableListView
    Inherits ListView

    Public Event ItemMoved As ItemMovedHandler
    ''' <summary>
    ''' Gates all three drag overrides; it does not affect the Move methods or SelectItem.
    ''' </summary>
    Private EnableDragDrop As Boolean = True

    Public Sub AddItemMovedHandler(handler As ItemMovedHandler)
        AddHandler ItemMoved, handler
    End Sub
    Public Sub RemoveItemMovedHandler(handler As ItemMovedHandler)
        RemoveHandler ItemMoved, handler
    End Sub
    Public Function IsDragEnabled() As Boolean
        Return EnableDragDrop
    End Function
    Public Sub SetDragEnabled(_enabled As Boolean)
        EnableDragDrop = _enabled
    End Sub

    Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
        If Not EnableDragDrop Then Exit Sub
        MyBase.OnItemDrag(e)
        ' The drag payload is the whole SelectedItems collection, but only its first item is moved
        ' on drop.
        DoDragDrop(SelectedItems, DragDropEffects.Move)
    End Sub


    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        If Not EnableDragDrop Then Exit Sub
        MyBase.OnDragEnter(e)
        ' Move is allowed only if one of the offered data format names equals the decoded string;
        ' otherwise Effect is left unchanged.
        For i As Integer = 0 To e.Data.GetFormats.Length - 1
            If e.Data.GetFormats()(i).Equals(StringDecoder.Decode(1691295240)) Then
                e.Effect = DragDropEffects.Move
            End If
        Next
    End Sub


    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        If Not EnableDragDrop Then Exit Sub
        MyBase.OnDragDrop(e)

        If Not SelectedItems.Count = 0 Then
            Dim sourceIndex As Integer = SelectedItems(0).Index

            Dim selectedItem = CType(SelectedItems(0).Clone(), ListViewItem)
            Dim p As Point = PointToClient(New Point(e.X, e.Y))

            Dim targetItem As ListViewItem = GetItemAt(p.X, p.Y)
            If targetItem Is Nothing Then Exit Sub
            Dim targetIndex As Integer = targetItem.Index
            ' The clone is inserted before the original is removed, so a later target needs one
            ' extra slot: source 1, target 3 inserts at 4, and removing 1 leaves the clone at 3.
            Select Case targetIndex.CompareTo(sourceIndex)
                Case 1
                    targetIndex = targetIndex + 1
                Case 0
                    Exit Sub
            End Select

            Items.Insert(targetIndex, selectedItem)
            ' The clone is not selected yet, so SelectedItems(0) is still the original here.
            SelectedItems(0).Remove()
            selectedItem.Selected = True
            RaiseEvent ItemMoved(selectedItem.Index)
        End If
    End Sub

    Public Sub MoveSelectedToTop()
        Try
            Dim selectedItem As ListViewItem
            selectedItem = CType(SelectedItems(0).Clone, ListViewItem)
            Items.Insert(0, selectedItem)
            SelectedItems(0).Remove()
            selectedItem.Selected = True
            RaiseEvent ItemMoved(0)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub MoveSelectedToBottom()
        Try
            Dim selectedItem As ListViewItem
            selectedItem = CType(SelectedItems(0).Clone, ListViewItem)
            Items.Insert(Items.Count, selectedItem)
            SelectedItems(0).Remove()
            selectedItem.Selected = True
            SelectedItems(0).EnsureVisible()
            RaiseEvent ItemMoved(Items.Count)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub MoveSelectedUp()
        Try
            Dim selectedItem As ListViewItem
            selectedItem = CType(SelectedItems(0).Clone, ListViewItem)
            ' Selected at 3: insert at 2, the original shifts to 4 and is removed, leaving the
            ' clone at 2. At index 0 the insert at -1 throws before anything changes.
            Items.Insert(SelectedIndices(0) - 1, selectedItem)
            SelectedItems(0).Remove()
            selectedItem.Selected = True
            RaiseEvent ItemMoved(selectedItem.Index)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub MoveSelectedDown()
        Try
            Dim selectedItem As ListViewItem
            selectedItem = CType(SelectedItems(0).Clone, ListViewItem)
            ' Uses +2 because the original is still present: selected at 3 inserts at 5, removing
            ' 3 leaves the clone at 4.
            Items.Insert(SelectedIndices(0) + 2, selectedItem)
            SelectedItems(0).Remove()
            selectedItem.Selected = True
            RaiseEvent ItemMoved(selectedItem.Index)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub SelectItem(_index As Integer)
        Try
            If Items.Count > 0 Then
                ' An index equal to Count is clamped to the last item. Any other out-of-range
                ' index is caught below with no selection made.
                If _index = Items.Count Then
                    _index = Items.Count - 1
                    Items(_index).Selected = True
                Else
                    Items(_index).Selected = True
                End If

                Items(_index).EnsureVisible()
                Me.Select()
            End If
        Catch ex As ArgumentOutOfRangeException

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Receives the index reported by the raising method.
    ''' </summary>
    Public Delegate Sub ItemMovedHandler(index As Integer)

End Class
