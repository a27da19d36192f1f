Namespace Shell
''' <summary>
''' The class type byte that starts the data of an item ID.
''' </summary>
Public Enum ItemIDType As Byte
    ''' <summary>An item without a fixed class, such as a delegate or property view item.</summary>
    VirtualItem = &H0
    ''' <summary>A root folder item, holding the class ID of a shell folder.</summary>
    RootRegItem = &H1F
    ''' <summary>A volume item of unknown drive type, holding its name such as "C:\".</summary>
    ComputerMisc = &H2F
    FsDirectory = &H31
    FsFile = &H32
    NetShare = &H43
    InternetSite = &H61
End Enum
End Namespace
