' Holds an NTFS attribute list as a collection of records. The list can be parsed from a byte
' buffer, enumerated, edited and dumped as indented diagnostic text. Records added through Add are
' kept sorted, while ReadFrom keeps them in buffer order. Size is the sum of the sizes the records
' report.
Imports System.IO

Namespace DiscUtils.Ntfs
Public Class AttributeList
    Implements IByteArraySerializable, IDiagnosticTraceable, ICollection(Of AttributeListRecord)

    ''' <summary>
    ''' Backing store; every collection member forwards to it.
    ''' </summary>
    Private ReadOnly _records As New List(Of AttributeListRecord)()

    Public ReadOnly Property Size() As Integer Implements IByteArraySerializable.Size
        Get
            ' Recomputed on every call, and 0 for an empty list.
            Dim total As Integer = 0
            For Each value In Me._records
                total += value.Size
            Next

            Return total
        End Get
    End Property

    Public Sub Add(ByVal item As AttributeListRecord) Implements ICollection(Of AttributeListRecord).Add
        Me._records.Add(item)
        ' The whole list is re-sorted on each add, using the record type's own ordering.
        Me._records.Sort()
    End Sub

    Public Sub Clear() Implements ICollection(Of AttributeListRecord).Clear
        Me._records.Clear()
    End Sub

    Public Function Contains(ByVal item As AttributeListRecord) As Boolean Implements ICollection(Of AttributeListRecord).Contains
        Return Me._records.Contains(item)
    End Function

    Public Sub CopyTo(array() As AttributeListRecord, ByVal arrayIndex As Integer) Implements ICollection(Of AttributeListRecord).CopyTo
        Me._records.CopyTo(array, arrayIndex)
    End Sub

    Public Sub Dump(ByVal writer As TextWriter, ByVal indent As String) Implements IDiagnosticTraceable.Dump
        writer.WriteLine(indent & "ATTRIBUTE LIST")
        For Each attr In Me._records
            attr.Dump(writer, indent & "  ")
        Next
    End Sub

    Public Function ReadFrom(ByVal buffer() As Byte, ByVal offset As Integer) As Integer Implements IByteArraySerializable.ReadFrom
        ' Earlier content is discarded first, so an empty buffer leaves an empty list.
        Me._records.Clear()

        Dim pos As Integer = 0
        While offset + pos < buffer.Length
            Dim record As New AttributeListRecord()
            Dim length As Integer = record.ReadFrom(buffer, offset + pos)
            ' Stops on a record that consumes no bytes, which would otherwise loop forever.
            If length <= 0 Then
                Exit While
            End If

            ' Example: with offset 8 and records of 32 and 40 bytes, pos goes to 32, then 72. The
            ' loop ends once 8 + 72 reaches the buffer length.
            pos += length
            Me._records.Add(record)
        End While

        ' Returns the bytes consumed relative to offset, not an absolute position.
        Return pos
    End Function

    Public Function Remove(ByVal item As AttributeListRecord) As Boolean Implements ICollection(Of AttributeListRecord).Remove
        Return Me._records.Remove(item)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of AttributeListRecord) Implements IEnumerable(Of AttributeListRecord).GetEnumerator
        Return Me._records.GetEnumerator()
    End Function

    Public ReadOnly Property Count As Integer Implements ICollection(Of AttributeListRecord).Count
        Get
            Return Me._records.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of AttributeListRecord).IsReadOnly
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Non-generic enumerator over the same backing list.
    ''' </summary>
    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me._records.GetEnumerator()
    End Function
End Class
End Namespace
