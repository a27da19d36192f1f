Namespace Serialization.PropertyStore
''' <summary>
''' The type of a serialized property value, with the VT_ numbers of the property set format. The
''' high four bits may add VT_VECTOR (0x1000) or VT_ARRAY (0x2000) to a base type.
''' </summary>
Public Enum PropVariantType As UShort
    VT_EMPTY = 0
    VT_NULL = 1
    VT_I2 = 2
    VT_I4 = 3
    VT_R4 = 4
    VT_R8 = 5
    VT_CY = 6
    VT_DATE = 7
    VT_BSTR = 8
    VT_ERROR = 10
    VT_BOOL = 11
    VT_VARIANT = 12
    VT_UNKNOWN = 13
    VT_DECIMAL = 14
    VT_I1 = 16
    VT_UI1 = 17
    VT_UI2 = 18
    VT_UI4 = 19
    VT_I8 = 20
    VT_UI8 = 21
    VT_INT = 22
    VT_UINT = 23
    VT_VOID = 24
    VT_LPSTR = 30
    VT_LPWSTR = 31
    VT_FILETIME = 64
    VT_BLOB = 65
    VT_STREAM = 66
    VT_STORAGE = 67
    VT_STREAMED_OBJECT = 68
    VT_STORED_OBJECT = 69
    VT_BLOB_OBJECT = 70
    VT_CF = 71
    VT_CLSID = 72
    VT_VERSIONED_STREAM = 73
    ''' <summary>VT_VECTOR | VT_VARIANT: the HeadingPairs vector of DocumentSummaryInformation.</summary>
    VtVecHeadingPair = &H100C
    ''' <summary>VT_VECTOR | VT_LPSTR: a vector of code page strings, such as DocPartTitles.</summary>
    VtVecUnalignedLpstr = &H101E
End Enum

''' <summary>
''' How the values of a serialized property set are named: by an integer ID or by a string.
''' </summary>
Public Enum PropertyKeyType
    IntegerName = 0
    StringName = 1
End Enum
End Namespace
