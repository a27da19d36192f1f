''' <summary>
''' Kinds of report entries. LabelMapper gives each its caption.
''' </summary>
Friend Enum LabelKind As Integer
    Address = 0
    File = 1
    ActiveTask = 2
    Baseline = 3
    Database = 4
    Script = 5
    Folder = 6
    Registry = 7
    Service = 8
End Enum
