Friend NotInheritable Class ZigZagCodec

    Public Shared Function FromZigZag32(ByVal value As UInteger) As Integer
        Dim shifted As Integer = CInt(value >> 1)
        Dim zero As Integer = 0
        ' Low bit set makes an all-ones mask: 5 gives 2 Xor -1 = -3, 4 gives 2.
        Dim result As Integer = shifted Xor (zero - CInt(value And 1UI))
        Return result
    End Function

    Public Shared Function FromZigZag64(ByVal value As ULong) As Long
        Dim shifted As Long = CLng(value >> 1)
        Dim zero As Long = 0L
        Dim result As Long = shifted Xor (zero - CLng(value And 1UL))
        Return result
    End Function
End Class
