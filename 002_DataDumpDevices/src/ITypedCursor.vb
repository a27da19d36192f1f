''' <summary>
''' Closeable cursor that shadows Current so that it returns T instead of Object.
''' </summary>
Friend Interface ITypedCursor(Of T)
    Inherits IDataCursor, ICloseable

    Shadows Function Current() As T
End Interface
