Namespace DiscUtils.Ntfs
''' <summary>
''' The type codes of NTFS attributes, as stored in the first 4 bytes of an attribute record.
''' </summary>
Public Enum AttributeType As UInteger
    None = &H0
    StandardInformation = &H10
    AttributeList = &H20
    FileName = &H30
    ObjectId = &H40
    SecurityDescriptor = &H50
    VolumeName = &H60
    VolumeInformation = &H70
    Data = &H80
    IndexRoot = &H90
    IndexAllocation = &HA0
    Bitmap = &HB0
    ReparsePoint = &HC0
    ExtendedAttributesInformation = &HD0
    ExtendedAttributes = &HE0
    PropertySet = &HF0
    LoggedUtilityStream = &H100
    [End] = &HFFFFFFFFUI
End Enum
End Namespace
