Namespace DiscUtils.Ntfs
''' <summary>
''' An entry of an attribute list as handed out by <see cref="AttributeListAttribute.Entries"/>.
''' </summary>
Public Class AttributeListEntry
    Private ReadOnly _record As AttributeListRecord

    Public Sub New(ByVal record As AttributeListRecord)
        Me._record = record
    End Sub

    Public ReadOnly Property AttributeType As AttributeType
        Get
            Return Me._record.Type
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me._record.Name
        End Get
    End Property

    Public ReadOnly Property StartVcn As ULong
        Get
            Return Me._record.StartVcn
        End Get
    End Property

    ''' <summary>
    ''' The file reference of the MFT record that holds the attribute: record number in the low
    ''' 48 bits, sequence number in the high 16.
    ''' </summary>
    Public ReadOnly Property BaseFileReference As ULong
        Get
            Return Me._record.BaseFileReference
        End Get
    End Property

    Public ReadOnly Property AttributeId As UShort
        Get
            Return Me._record.AttributeId
        End Get
    End Property
End Class
End Namespace
