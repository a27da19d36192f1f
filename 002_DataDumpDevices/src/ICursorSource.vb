''' <summary>
''' Supplies an untyped IDataCursor; ITypedCursorSource adds a typed enumerator on top.
''' </summary>
Friend Interface ICursorSource
    Function GetCursor() As IDataCursor
End Interface
