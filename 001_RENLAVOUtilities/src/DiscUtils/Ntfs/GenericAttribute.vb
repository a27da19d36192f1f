Namespace DiscUtils.Ntfs
''' <summary>
''' An attribute of an MFT record. Attributes whose value this library reads get their own
''' class through <see cref="FromRecord"/>.
''' </summary>
Public Class GenericAttribute
    Private ReadOnly _record As AttributeRecord

    Public Sub New(ByVal record As AttributeRecord)
        Me._record = record
    End Sub

    Public ReadOnly Property AttributeType As AttributeType
        Get
            Return Me._record.AttributeType
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Me._record.Name
        End Get
    End Property

    Public ReadOnly Property Content As IBuffer
        Get
            Return Me._record.Content
        End Get
    End Property

    ''' <summary>
    ''' Creates the class that reads the record's type. Only resident values can be read, so a
    ''' non-resident attribute (such as a long attribute list) stays a GenericAttribute.
    ''' </summary>
    Public Shared Function FromRecord(ByVal record As AttributeRecord) As GenericAttribute
        If record.IsNonResident Then Return New GenericAttribute(record)

        Select Case record.AttributeType
            Case AttributeType.StandardInformation
                Return New StandardInformationAttribute(record)
            Case AttributeType.AttributeList
                Return New AttributeListAttribute(record)
            Case AttributeType.FileName
                Return New FileNameAttribute(record)
            Case AttributeType.ObjectId
                Return New ObjectIdAttribute(record)
            Case Else
                Return New GenericAttribute(record)
        End Select
    End Function
End Class
End Namespace
