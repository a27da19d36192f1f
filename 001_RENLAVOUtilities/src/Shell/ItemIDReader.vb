' Reads one size-prefixed item ID into a supplied ItemID, storing only the payload after the
' two-byte size.
Imports System.IO

Namespace Shell
Public Class ItemIDReader
    Implements IBinaryReadable

    Private ReadOnly _item As ItemID

    ''' <summary>
    ''' Gets the <see cref="ItemID"/> that's being read.
    ''' </summary>
    Public ReadOnly Property Item As ItemID
        Get
            Return _item
        End Get
    End Property

    Public Sub New(shitem As ItemID)
        Me._item = shitem
    End Sub

    Public Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom

        Dim idSize = reader.ReadUInt16()

        ' Sizes 0 to 2 carry no payload and leave Data as Nothing, which the list reader treats as
        ' the end; a size of 20 reads 18 bytes.
        If idSize > 2 Then

            Dim dataSize = idSize - 2

            If (reader.BaseStream.Length - reader.BaseStream.Position) < dataSize Then
                Throw New InvalidItemIDListException(Messages.ItemIDReader_NotEnoughData)
            End If

            _item.Data = reader.ReadBytes(dataSize)

        End If

    End Sub

End Class
End Namespace
