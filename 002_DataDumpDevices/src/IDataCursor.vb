''' <summary>
''' Untyped cursor: MoveNext returns a Boolean, Current returns Object, plus Reset.
''' </summary>
Friend Interface IDataCursor
    Function MoveNext() As Boolean
    Function Current() As Object
    Sub Reset()
End Interface
