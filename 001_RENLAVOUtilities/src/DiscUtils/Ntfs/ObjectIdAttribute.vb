Namespace DiscUtils.Ntfs
''' <summary>
''' The $OBJECT_ID attribute: the object id GUID, optionally followed by the birth volume id,
''' birth object id and domain id (16 bytes each).
''' </summary>
Public NotInheritable Class ObjectIdAttribute
    Inherits GenericAttribute

    Public Sub New(ByVal record As AttributeRecord)
        MyBase.New(record)
        Dim data() As Byte = Utilities.ReadAll(MyBase.Content)
        Me.ObjectId = Utilities.ToGuidLittleEndian(data, 0)
        ' The three birth ids are optional and stay Guid.Empty when the value holds only 16 bytes.
        If data.Length >= 64 Then
            Me.BirthVolumeId = Utilities.ToGuidLittleEndian(data, 16)
            Me.BirthObjectId = Utilities.ToGuidLittleEndian(data, 32)
            Me.DomainId = Utilities.ToGuidLittleEndian(data, 48)
        End If
    End Sub

    Public ReadOnly Property ObjectId As Guid
    Public ReadOnly Property BirthVolumeId As Guid
    Public ReadOnly Property BirthObjectId As Guid
    Public ReadOnly Property DomainId As Guid
End Class
End Namespace
