''' <summary>
''' A single Close method, which ITypedCursor inherits along with IDataCursor.
''' </summary>
Friend Interface ICloseable
    Sub Close()
End Interface
