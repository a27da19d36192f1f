' Represents an NTFS attribute list attribute: the constructor reads the whole content and parses
' it into records, which Entries wraps as AttributeListEntry objects.
Namespace DiscUtils.Ntfs
Public NotInheritable Class AttributeListAttribute
    Inherits GenericAttribute

    Private ReadOnly _list As AttributeList

    Public Sub New(ByVal record As AttributeRecord)
        MyBase.New(record)
        Dim buffer() As Byte = Utilities.ReadAll(MyBase.Content)
        Me._list = New AttributeList
        Me._list.ReadFrom(buffer, 0)
    End Sub

    Public ReadOnly Property Entries As ICollection(Of AttributeListEntry)
        Get
            ' Built fresh on every read, so edits to the result do not reach the parsed records.
            Dim result As New List(Of AttributeListEntry)()
            For Each rec As AttributeListRecord In Me._list
                result.Add(New AttributeListEntry(rec))
            Next

            Return result
        End Get
    End Property
End Class
End Namespace
