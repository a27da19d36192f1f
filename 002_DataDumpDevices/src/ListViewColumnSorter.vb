''' <summary>
''' Compares ListView items by the text of one subitem column, and an item without that column
''' counts as empty text. If both texts are numeric, they are compared by their Val values;
''' otherwise String.Compare is used. Descending order swaps the operands. Example: in ascending
''' order "9" against "10" gives -1 numerically, although as plain text "10" would sort first.
''' </summary>
Friend NotInheritable Class ListViewColumnSorter
  Implements IComparer

  Private _columnIndex As Integer
  Private _sortOrder As SortOrder

  Public Sub New(ByVal columnIndex As Integer, ByVal sortOrder As SortOrder)
    Me._columnIndex = columnIndex
    Me._sortOrder = sortOrder
  End Sub

  Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

    Dim itemX As ListViewItem = x
    Dim itemY As ListViewItem = y

    Dim textX As String
    If itemX.SubItems.Count <= Me._columnIndex Then
      textX = String.Empty
    Else
      textX = itemX.SubItems(Me._columnIndex).Text
    End If

    Dim textY As String
    If itemY.SubItems.Count <= Me._columnIndex Then
      textY = String.Empty
    Else
      textY = itemY.SubItems(Me._columnIndex).Text
    End If

    Dim result As Integer

    If Me._sortOrder = SortOrder.Ascending Then

      If (IsNumeric(textX) And IsNumeric(textY)) Then
        result = Val(textX).CompareTo(Val(textY))
      Else
        result = String.Compare(textX, textY)
      End If

    Else

      If (IsNumeric(textX) And IsNumeric(textY)) Then
        result = Val(textY).CompareTo(Val(textX))
      Else
        result = String.Compare(textY, textX)
      End If

    End If

    Compare = result

  End Function

End Class
