''' <summary>
''' Outcome of a job: an offset, a JobState value and an Exception field.
''' </summary>
Friend Structure JobReport
    Public Offset As Long
    Public State As JobState
    Public [Error] As Exception
End Structure
