''' <summary>
''' Decodes zigzag-encoded unsigned values back to signed ones, with the low bit giving the sign: 3
''' gives -2, and 4 gives 2.
''' </summary>
Friend NotInheritable Class ZigZagCodec

    Public Shared Function FromZigZag32(ByVal value As UInteger) As Integer
        Dim shifted As Integer = CInt(value >> 1)
        Return shifted Xor (0 - CInt(value And 1UI))
    End Function

    Public Shared Function FromZigZag64(ByVal value As ULong) As Long
        Dim shifted As Long = CLng(value >> 1)
        Return shifted Xor (0L - CLng(value And 1UL))
    End Function
End Class
