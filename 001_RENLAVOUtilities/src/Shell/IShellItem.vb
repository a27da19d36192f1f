Namespace Shell
''' <summary>
''' A reader of an item ID list below one root folder; it rebuilds the path the list stands for.
''' </summary>
Public Interface IShellItem
    ReadOnly Property DisplayName As String
    ReadOnly Property FullPath As String
    Sub ProcessItemIdList(shellItems As List(Of ItemID))
End Interface
End Namespace
