Namespace Shell
''' <summary>
''' An item ID list: its items and its length in bytes, terminator included.
''' </summary>
Public Interface IIDList
    ReadOnly Property Items As List(Of ItemID)
    ReadOnly Property Length As Integer
End Interface
End Namespace
