''' <summary>
''' Value type: a default instance has Offset 0 and Error Nothing.
''' </summary>
Friend Structure FailureInfo
    Public Offset As Long
    Public Source As JobState
    Public [Error] As Exception
End Structure
