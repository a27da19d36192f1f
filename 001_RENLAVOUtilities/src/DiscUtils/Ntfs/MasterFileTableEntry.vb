Imports System.IO

Namespace DiscUtils.Ntfs
''' <summary>
''' One record of the NTFS master file table, read from its bytes. Header: "FILE" (4 bytes),
''' update sequence offset (2) and count (2), log sequence number (8), sequence number (2),
''' hard link count (2), offset of the first attribute (2), flags (2), used size (4), allocated
''' size (4). The attribute records follow, ended by type &amp;HFFFFFFFF.
''' </summary>
Public Class MasterFileTableEntry
    ''' <summary>
    ''' NTFS protects a record in strides of 512 bytes, whatever the sector size.
    ''' </summary>
    Private Const FixupStride As Integer = 512

    Private ReadOnly _attributes As New List(Of GenericAttribute)()

    ''' <summary>
    ''' Reads the record at <paramref name="offset"/>. The last two bytes of each 512-byte stride
    ''' are checked against the update sequence number and given back their saved values.
    ''' </summary>
    ''' <exception cref="InvalidDataException">The signature is not FILE, or a stride does not end
    ''' with the update sequence number (a torn write).</exception>
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        If Utilities.BytesToString(buffer, offset, 4) <> "FILE" Then
            Throw New InvalidDataException("The MFT record does not start with FILE.")
        End If

        Dim data(CInt(Utilities.ToUInt32LittleEndian(buffer, offset + &H1C)) - 1) As Byte
        Array.Copy(buffer, offset, data, 0, data.Length)

        Dim usaOffset As Integer = Utilities.ToUInt16LittleEndian(data, &H4)
        Dim usaCount As Integer = Utilities.ToUInt16LittleEndian(data, &H6)
        For i As Integer = 1 To usaCount - 1
            Dim strideEnd As Integer = i * FixupStride - 2
            If data(strideEnd) <> data(usaOffset) OrElse data(strideEnd + 1) <> data(usaOffset + 1) Then
                Throw New InvalidDataException("The MFT record fails its update sequence check.")
            End If

            data(strideEnd) = data(usaOffset + i * 2)
            data(strideEnd + 1) = data(usaOffset + i * 2 + 1)
        Next

        Dim pos As Integer = Utilities.ToUInt16LittleEndian(data, &H14)
        While pos + 8 <= data.Length AndAlso Utilities.ToUInt32LittleEndian(data, pos) <> AttributeType.End
            Dim record As New AttributeRecord()
            Dim length As Integer = record.ReadFrom(data, pos)
            If length <= 0 Then
                Exit While
            End If

            Me._attributes.Add(GenericAttribute.FromRecord(record))
            pos += length
        End While
    End Sub

    ''' <summary>
    ''' The attributes in the order they are stored.
    ''' </summary>
    Public ReadOnly Property Attributes As ICollection(Of GenericAttribute)
        Get
            Return Me._attributes
        End Get
    End Property
End Class
End Namespace
