Namespace Shell
''' <summary>
''' The NTFS reparse point tag of a file, as stored after its MFT reference.
''' </summary>
Public Enum ReparseTag As UInteger
    MountPoint = &HA0000003UI
    SymbolicLink = &HA000000CUI
End Enum
End Namespace
