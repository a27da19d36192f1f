Namespace Shell
''' <summary>
''' The messages of the shell item readers.
''' </summary>
Friend NotInheritable Class Messages
    Friend Const ItemIDList_NotEnoughData As String = "The item ID list is longer than the data that remains."
    Friend Const ItemIDReader_NotEnoughData As String = "The item ID is longer than the data that remains."
    Friend Const ShellItemList_ReadError As String = "The item ID list could not be read."
    ''' <summary>
    ''' {0} takes the size read from the item and {1} the minimum it needs; a size of 2 against a
    ''' minimum of 4 reads "its size is 2, but at least 4 bytes are needed."
    ''' </summary>
    Friend Const ShellItem_InvalidFormat_x_ As String = "Invalid shell item: its size is {0}, but at least {1} bytes are needed."
    Friend Const IDDrive_SourceFile As String = "IDDrive.vb"
    Friend Const IDDrive_MemberName As String = "TryRead"
End Class
End Namespace
