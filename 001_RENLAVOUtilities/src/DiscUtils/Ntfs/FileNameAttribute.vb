Imports System.Text

Namespace DiscUtils.Ntfs
''' <summary>
''' The $FILE_NAME attribute: parent directory reference (8 bytes), four FILETIME stamps,
''' allocated and real size (8 each), flags (4), reparse/EA data (4), name length in characters
''' (1), name space (1), then the name in UTF-16.
''' </summary>
Public NotInheritable Class FileNameAttribute
    Inherits GenericAttribute

    Public Sub New(ByVal record As AttributeRecord)
        MyBase.New(record)
        Dim data() As Byte = Utilities.ReadAll(MyBase.Content)
        Me.ParentDirectory = Utilities.ToUInt64LittleEndian(data, &H0)
        Me.CreationTime = Utilities.ReadDateTime(data, &H8)
        Me.ModificationTime = Utilities.ReadDateTime(data, &H10)
        Me.MftChangedTime = Utilities.ReadDateTime(data, &H18)
        Me.LastAccessTime = Utilities.ReadDateTime(data, &H20)
        Me.AllocatedSize = Utilities.ToUInt64LittleEndian(data, &H28)
        Me.RealSize = Utilities.ToUInt64LittleEndian(data, &H30)
        Me.FileAttributes = CType(Utilities.ToUInt32LittleEndian(data, &H38), IO.FileAttributes)
        Me.FileName = Encoding.Unicode.GetString(data, &H42, data(&H40) * 2)
    End Sub

    ''' <summary>
    ''' The parent's file reference: record number in the low 48 bits, sequence number in the
    ''' high 16.
    ''' </summary>
    Public ReadOnly Property ParentDirectory As ULong
    Public ReadOnly Property CreationTime As DateTime
    Public ReadOnly Property ModificationTime As DateTime
    Public ReadOnly Property MftChangedTime As DateTime
    Public ReadOnly Property LastAccessTime As DateTime
    Public ReadOnly Property AllocatedSize As ULong
    Public ReadOnly Property RealSize As ULong
    Public ReadOnly Property FileAttributes As IO.FileAttributes
    Public ReadOnly Property FileName As String
End Class
End Namespace
