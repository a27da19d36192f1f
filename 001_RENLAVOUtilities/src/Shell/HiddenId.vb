Namespace Shell
''' <summary>
''' The signature of an extension (hidden) block of an item ID: 0xBEEF followed by the block type.
''' </summary>
Public Enum HiddenId As Integer
    ''' <summary>
    ''' Each value is 0xBEEF in the high 16 bits and the block type in the low 16. Because the enum
    ''' is an Integer and the top bit is set, every value is negative; Empty is -1091633152.
    ''' HexStringJsonConverter writes it as "0xBEEF0000" and parses it back in Int32, which restores
    ''' the same negative value.
    ''' </summary>
    Empty = &HBEEF0000
    UrlFragment = &HBEEF0001
    UrlQuery = &HBEEF0002
    Juntion = &HBEEF0003
    IdFolderEx = &HBEEF0004
    DocFindData = &HBEEF0005
    Personalized = &HBEEF0006
    Recycle2 = &HBEEF0007
    RecycleBinData = &HBEEF0008
    RecycleBinOriginal = &HBEEF0009
    ParentFolder = &HBEEF000A
    StartPaneData = &HBEEF000B
    NavigateMarker = &HBEEF000C
    Beef000E = &HBEEF000E
    Beef0010 = &HBEEF0010
    Beef0013 = &HBEEF0013
    Uri = &HBEEF0014
    Beef0016 = &HBEEF0016
    Beef0017 = &HBEEF0017
    Beef0019 = &HBEEF0019
    Beef001A = &HBEEF001A
    Beef001B = &HBEEF001B
    Beef001D = &HBEEF001D
    Beef001E = &HBEEF001E
    Beef0021 = &HBEEF0021
    Beef0024 = &HBEEF0024
    Beef0025 = &HBEEF0025
    Beef0026 = &HBEEF0026
    Beef0027 = &HBEEF0027
    FileAttributes = &HBEEF0029
    Beef002B = &HBEEF002B
    Beef002C = &HBEEF002C
End Enum
End Namespace
