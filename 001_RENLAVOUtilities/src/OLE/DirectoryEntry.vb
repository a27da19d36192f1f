Imports RENLAVO.Utilities.Extensions

Namespace OLE
''' <summary>A struct in the Directory Stream of the OLE Compound File.</summary>
Public Class DirectoryEntry
    Implements IStorageEntry

    ''' <summary>
    ''' Property set streams are named with a leading character 5 before the readable name;
    ''' IsPropertySet and GetPropertySetName both depend on this prefix.
    ''' </summary>
    Private ReadOnly propertySetStreamPrefix As String = Convert.ToChar(5)
    ''' <summary>
    ''' Sibling and child IDs start at -1, the same value Read forces for invalid entries, which
    ''' define none.
    ''' </summary>
    Private _ChildID As Integer = -1
    Private _clsID As Guid
    Private _color As DEColor = DEColor.Black
    Private _created As Date
    Private _modified As Date
    Private _name() As Byte
    Private _leftSibling As Integer = -1
    Private ReadOnly _nameStr As String = String.Empty
    Private _nameLen As Int16
    Private _rightSibling As Integer = -1
    Private _sector As Integer = -2
    Private _state As Integer
    Private _type As STGType = STGType.Invalid   ' 00: Invalid; 01: Storage; 02: Stream; 05: Root Storage
    Private _streamLen As Int64

    Public ReadOnly Property ChildID As Integer Implements IStorageEntry.ChildID
        Get
            Return _ChildID
        End Get
    End Property

    Public ReadOnly Property CLSID As Guid Implements IStorageEntry.CLSID
        Get
            Return _clsID
        End Get
    End Property

    Public ReadOnly Property ColorFlag As DEColor Implements IStorageEntry.ColorFlag
        Get
            Return _color
        End Get
    End Property

    Public ReadOnly Property DateCreated As Date Implements IStorageEntry.DateCreated
        Get
            Return _created
        End Get
    End Property

    Public ReadOnly Property DateModified As Date Implements IStorageEntry.DateModified
        Get
            Return _modified
        End Get
    End Property

    Public ReadOnly Property IsPropertySet As Boolean Implements IStorageEntry.IsPropertySet
        Get
            Return Me.Name.StartsWith(propertySetStreamPrefix, StringComparison.Ordinal)
        End Get
    End Property

    Public ReadOnly Property LeftSiblingID As Integer Implements IStorageEntry.LeftSiblingID
        Get
            Return _leftSibling
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IStorageEntry.Name
        Get
            Return GetName()
        End Get
    End Property

    Public ReadOnly Property RightSiblingID As Integer Implements IStorageEntry.RightSiblingID
        Get
            Return _rightSibling
        End Get
    End Property

    ''' <summary>Stream: Starting Sector; Storage Unless it's the root sector, then: No meaning.</summary>
    Public ReadOnly Property SectorID As Integer Implements IStorageEntry.SectorID
        Get
            Return _sector
        End Get
    End Property

    Public ReadOnly Property State As Integer Implements IStorageEntry.State
        Get
            Return _state
        End Get
    End Property

    ''' <summary>Stream: Stream Length, if less than 4096, Mini Stream; Storage: Not used; Root: Size of the Mini Stream.</summary>
    Public ReadOnly Property StreamLength As Int64 Implements IStorageEntry.StreamLength
        Get
            Return _streamLen
        End Get
    End Property

    ''' <summary>STGTY_INVALID(0), STGTY_STORAGE(1), STGTY_STREAM(2), STGTY_ROOT(5).</summary>
    ''' <value>https://msdn.microsoft.com/en-us/library/ms896422(v=exchg.65).aspx</value>
    Public ReadOnly Property Type As STGType
        Get
            Return _type
        End Get
    End Property

    ''' <summary>Reads the directory entry from stream.</summary>
    Public Sub Read(ByVal stream As System.IO.Stream) Implements IStorageEntry.Read
        'https://blogs.msdn.microsoft.com/openspecification/2009/06/18/the-dance-of-the-bytes-close-encounters-of-the-doc-file-kind/
        Dim br As New System.IO.BinaryReader(stream)
        ' The fields below total 128 bytes (64+2+1+1+4+4+4+16+4+8+8+4+8) and must be read in this
        ' order, leaving the stream at the next entry. The reader is not disposed because
        ' disposing a BinaryReader closes the underlying stream.
        _name = br.ReadBytes(64) 'Directory entry name (UTF-16), 64 bytes.
        _nameLen = br.ReadInt16() 'Length of the name in bytes, including the terminating null.
        _type = CType(br.ReadByte(), STGType) 'Type of directory entry: Invalid = 0; Storage = 1; Stream = 2; Root = 5
        _color = CType(br.ReadByte(), DEColor) 'Flag to indicate whether directory entry color is red(0x00) or black(0x01); this is important in Red-Black Tree Indexes
        _leftSibling = br.ReadInt32() 'Left sibling entry ID
        _rightSibling = br.ReadInt32() 'Right sibling entry ID
        _ChildID = br.ReadInt32() 'Child entry ID
        ' The IDs are read before being reset so the stream still moves past their 12 bytes.
        If _type = STGType.Invalid Then '(0)STGTY_INVALID does not define a leftSiblingID, rightSiblingID or ChildID: https://msdn.microsoft.com/en-us/library/ms896422(v=exchg.65).aspx
            _leftSibling = -1
            _rightSibling = -1
            _ChildID = -1
        End If
        _clsID = New Guid(br.ReadBytes(16)) 'This class ident(ifier) is only valid for storages in a Compound File; set via a setclass method
        _state = br.ReadInt32() 'User-defined state bits
        _created = DateConverter.FromFiletime(br.ReadInt64()) 'create createTime as .NET DateTime (FILETIME);
        _modified = DateConverter.FromFiletime(br.ReadInt64()) 'create modTime as .NET DateTime (FILETIME);
        _sector = br.ReadInt32() 'Stream: Starting Sector; Storage = No meaning.
        _streamLen = br.ReadInt64() 'Stream: Stream Length, if < 4096, Mini Stream; Storage = Not used; Root = Size of the Mini Stream.
    End Sub

    ''' <summary>If it's a property stream, returns the property stream name.</summary>
    Public Function GetPropertySetName() As String Implements IStorageEntry.GetPropertySetName
        ' Only the single prefix character is dropped; entries that are not property sets give an
        ' empty string.
        If Me.IsPropertySet Then Return Name.Substring(1)
        Return String.Empty
    End Function

    Public Overrides Function ToString() As String
        Dim formatText As String = My.Resources.DirectoryEntry_ToString
        ' Anything that is not a stream, including root and invalid entries, is labelled as a
        ' storage.
        Dim typeName As String = If(Type = STGType.Stream, My.Resources.Stream, My.Resources.Storage)
        Return String.Format(formatText, typeName, Me.Name, Me.SectorID)
    End Function

    Public Function GetNameBytes() As Byte()
        Return _name
    End Function

    Private Function GetName() As String
        Try
            ' Name bytes that are null or empty, as before Read runs, give an empty name.
            If _name.IsNullOrEmpty() Then Return String.Empty
            ' A length outside 4..64 is not trusted; the name then comes from all the bytes read,
            ' with trailing nulls trimmed.
            If (_nameLen < 4) OrElse (_nameLen > 64) Then Return System.Text.Encoding.Unicode.GetString(_name).TrimEnd(ChrW(0)) 'Trim first
            ' The length counts bytes including the 2-byte terminator: 22 bytes keep (22-1)\2 = 10
            ' characters.
            Return System.Text.Encoding.Unicode.GetString(_name).Remove((_nameLen - 1) \ 2)
        Catch
            Return String.Empty
        End Try
    End Function
End Class

''' <summary>
''' Contains the ID and offset for a property.
''' </summary>
Public Structure PropertyEntry
    Public Id As Integer
    Public Offset As Integer

    Public Overrides Function ToString() As String
        Dim formatText As String = My.Resources.PropertyEntry_ToString
        Return String.Format(formatText, Id, Offset)
    End Function
End Structure
End Namespace
