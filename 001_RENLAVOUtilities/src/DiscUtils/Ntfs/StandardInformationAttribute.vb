Namespace DiscUtils.Ntfs
''' <summary>
''' The $STANDARD_INFORMATION attribute: four FILETIME stamps (creation, modification, MFT
''' change, last access) at 0, 8, 16 and 24, then the file attribute flags at 32.
''' </summary>
Public NotInheritable Class StandardInformationAttribute
    Inherits GenericAttribute

    Public Sub New(ByVal record As AttributeRecord)
        MyBase.New(record)
        Dim data() As Byte = Utilities.ReadAll(MyBase.Content)
        Me.CreationTime = Utilities.ReadDateTime(data, &H0)
        Me.ModificationTime = Utilities.ReadDateTime(data, &H8)
        Me.MftChangedTime = Utilities.ReadDateTime(data, &H10)
        Me.LastAccessTime = Utilities.ReadDateTime(data, &H18)
        Me.FileAttributes = CType(Utilities.ToUInt32LittleEndian(data, &H20), IO.FileAttributes)
    End Sub

    Public ReadOnly Property CreationTime As DateTime
    Public ReadOnly Property ModificationTime As DateTime
    Public ReadOnly Property MftChangedTime As DateTime
    Public ReadOnly Property LastAccessTime As DateTime
    Public ReadOnly Property FileAttributes As IO.FileAttributes
End Class
End Namespace
