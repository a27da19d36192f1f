Namespace Serialization
''' <summary>
''' The key kind that a buffer written by <see cref="DictionarySerializer"/> starts with, as an Int32.
''' </summary>
Public Enum DictionaryType
    Unknown = 0
    IntegerKey = 1
    StringKey = 2
End Enum

''' <summary>
''' The Int32 code written before each value by <see cref="DictionarySerializer"/>, naming how its
''' payload is laid out.
''' </summary>
Public Enum ValueKind
    Unknown = 0
    [Nothing] = 1
    [Boolean] = 2
    [Byte] = 3
    ByteArray = 4
    [Char] = 5
    CharArray = 6
    DateTime = 7
    [Decimal] = 8
    [Double] = 9
    Int16 = 10
    Int32 = 11
    Int32Array = 12
    Int64 = 13
    Int64Array = 14
    [SByte] = 15
    [Single] = 16
    [String] = 17
    StringArray = 18
    UInt16 = 19
    UInt32 = 20
    UInt64 = 21
    ObjectArray = 22
    StringObjectDictionary = 23
    IntegerObjectDictionary = 24
    GUID = 25
End Enum
End Namespace
