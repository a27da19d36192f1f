Imports System.IO

Namespace Shell
Public Class ItemIDList
    Implements IBinaryReadable, IIDList

    Private ReadOnly _items As New List(Of ItemID)
    Private ReadOnly _length As UShort

    ''' <summary>
    ''' Gets the IDs stored in this <see cref="ItemIDList"/>.
    ''' </summary>
    Public ReadOnly Property Items As List(Of ItemID) Implements IIDList.Items
        Get
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' Gets the length of the ITEMIDLIST structure in bytes, including the two bytes of the terminal zero (0x00,0x00).
    ''' </summary>
    Public ReadOnly Property Length As Integer Implements IIDList.Length
        Get
            Return _length
        End Get
    End Property

    ''' <summary>
    ''' Gets the offset of the reader's underlying stream used to read this ItemIDList structure.
    ''' </summary>
    Public ReadOnly Property Offset As Long
        Get
            Return _offset
        End Get
    End Property
    Private _offset As Long

    ''' <summary>
    ''' Creates a new ITEMIDLIST structure with the specified length.
    ''' </summary>
    ''' <param name="length">The length of the ITEMIDLIST structure in bytes, including the two bytes of the terminal zero (0x00,0x00).</param>
    Public Sub New(ByVal length As UInt16)
        _length = length
    End Sub

    Public Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom

        ' Checked before any read, so a declared length longer than the remaining stream fails
        ' without consuming bytes.
        If _length > (reader.BaseStream.Length - reader.BaseStream.Position) Then
            Throw New InvalidItemIDListException(Messages.ItemIDList_NotEnoughData)
        End If

        ' A zero length means an empty list with no terminator to read. Items stays empty and
        ' Offset stays 0.
        If _length = 0 Then
            Return
        End If

        Me._offset = reader.BaseStream.Position

        ReadItemID(reader)

    End Sub

    Private Sub ReadItemID(ByVal reader As BinaryReader)

        Try

            Dim i As Integer = 0

            Do

                Dim item As New ItemID(Nothing)

                Dim itemReader As New ItemIDReader(item)

                itemReader.ReadFrom(reader)

                ' The terminator counts as 2 bytes, so i ends at the total including the terminal
                ' zero. For example, items of Length 20 and 10 plus the terminator give 32.
                i += If(item.Data Is Nothing, 2, item.Length)

                ' A list ending before the declared length is accepted, and only an overrun fails.
                If i > _length Then
                    Throw New InvalidItemIDListException(Messages.ItemIDList_NotEnoughData)
                End If

                ' Any item size of 2 or less leaves Data Nothing, and that ends the list.
                If item.Data Is Nothing Then
                    Exit Do
                End If

                _items.Add(item)

            Loop

        Catch ex As Exception

            ' Every failure, including the bound checks above, is rethrown as one exception type
            ' with the original as the inner exception.
            Throw New InvalidItemIDListException(Messages.ShellItemList_ReadError, ex)

        End Try

    End Sub

End Class
End Namespace
