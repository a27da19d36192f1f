''' <summary>
''' Cursor source whose GetEnumerator returns a typed, closeable cursor over T.
''' </summary>
Friend Interface ITypedCursorSource(Of T)
    Inherits ICursorSource

    Function GetEnumerator() As ITypedCursor(Of T)
End Interface
