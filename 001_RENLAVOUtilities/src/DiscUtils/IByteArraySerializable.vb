Namespace DiscUtils
''' <summary>
''' A structure read from bytes as it is laid out on disk. The interface of this name in
''' DiscUtils.Streams also asks for WriteTo; the records of this library are only read.
''' </summary>
Public Interface IByteArraySerializable
    ''' <summary>
    ''' The number of bytes the structure takes.
    ''' </summary>
    ReadOnly Property Size As Integer

    ''' <summary>
    ''' Reads the structure at <paramref name="offset"/> and returns the number of bytes it took.
    ''' </summary>
    Function ReadFrom(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
End Interface
End Namespace
