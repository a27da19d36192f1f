Namespace Shell
''' <summary>
''' The values of a drive (volume) item: flags, name such as "C:\", sizes, signature and class ID.
''' </summary>
Public Interface IIDDrive
    ReadOnly Property Flags As Byte
    ReadOnly Property DriveName As String
    ReadOnly Property Size As ULong
    ReadOnly Property FreeSpace As ULong
    ReadOnly Property Signature As UShort
    ReadOnly Property ClsId As Guid?
End Interface
End Namespace
