' Wraps an NTFS master file table entry. At construction it scans the entry's attributes once and
' keeps the standard information, object ID and file name attributes for direct access. File names
' are kept in entry order, and the last one is exposed as the current name. Nothing is refreshed
' later if the entry changes.
Namespace DiscUtils.Ntfs.Adapters
Public Class MftEntryInfoAdapter
    Public Sub New(ByVal mft As MasterFileTableEntry)
        MyBase.New()
        Me.BuildFrom(mft)
    End Sub

    Private _entry As MasterFileTableEntry

    Public ReadOnly Property Entry As MasterFileTableEntry
        Get
            Return Me._entry
        End Get
    End Property

    ''' <summary>
    ''' Most recent file name of the record
    ''' </summary>
    ''' <returns>Most recent <see cref="FileNameAttribute"/>. Can be Nothing</returns>
    Public ReadOnly Property FileNameAttribute As FileNameAttribute
        Get
            ' Returns the last file name collected, or Nothing when the entry had no file name
            ' attribute.
            Return If(Me._fileNames.Count > 0, Me._fileNames(Me._fileNames.Count - 1), Nothing)
        End Get
    End Property

    Public ReadOnly Property FileNameAttributes As List(Of FileNameAttribute)
        Get
            ' The live list is returned, so a caller that edits it also changes what
            ' FileNameAttribute reports.
            Return Me._fileNames
        End Get
    End Property

    Private ReadOnly _fileNames As New List(Of FileNameAttribute)

    Private _objectIdAttribute As ObjectIdAttribute

    Public ReadOnly Property ObjectIdAttribute As ObjectIdAttribute
        Get
            Return Me._objectIdAttribute
        End Get
    End Property

    Private _standardInformationAttribute As StandardInformationAttribute

    Public ReadOnly Property StandardInformationAttribute As StandardInformationAttribute
        Get
            Return Me._standardInformationAttribute
        End Get
    End Property

    ''' <summary>
    ''' Runs once, from the constructor.
    ''' </summary>
    Private Sub BuildFrom(ByVal mft As MasterFileTableEntry)
        Me._entry = mft

        For Each attr In mft.Attributes
            Select Case attr.AttributeType
                ' If a single-valued attribute type appears more than once, the last one seen
                ' wins, while every file name is kept.
                Case AttributeType.StandardInformation
                    Me._standardInformationAttribute = CType(attr, StandardInformationAttribute)
                Case AttributeType.FileName
                    Me._fileNames.Add(CType(attr, FileNameAttribute))
                Case AttributeType.ObjectId
                    Me._objectIdAttribute = CType(attr, ObjectIdAttribute)
            End Select
        Next
    End Sub
End Class
End Namespace
