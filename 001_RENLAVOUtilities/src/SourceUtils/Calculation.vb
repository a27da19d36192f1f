Namespace SourceUtils
''' <summary> Provides a class for different types of calculation strategies. </summary>
Public Class Calculation
    ''' <summary> Converts Address to Logical Block Address (LBA). </summary>
    ''' <param name="address"> Address to convert to LBA </param>
    ''' <returns> Logical Block Address </returns>
    Public Shared Function LbaFromAddress(address As Long) As Long
        ' Blocks are 512 bytes and integer division drops the remainder, so address 1536 gives
        ' block 3 and address 1000 gives block 1.
        Return address \ 512
    End Function

    ''' <summary> Converts Logical Block Address (LBA) count to address. </summary>
    ''' <param name="lbaCount"> Logical Block Address count to convert to address </param>
    ''' <returns> Address </returns>
    Public Shared Function AddressFromLba(lbaCount As Long) As Long
        ' Returns the start of the block, so block 3 gives 1536.
        Return lbaCount * 512
    End Function
End Class
End Namespace
