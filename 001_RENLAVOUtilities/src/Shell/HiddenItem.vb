' Base for typed views over a hidden item's bytes. The constructor checks the HiddenItemId and
' encoding and copies the item's Id and Version into fields. Each subclass's TryRead then parses
' _hiddenItemId's data by _version. Callers must construct an item and then call TryRead, because
' subclass properties keep their default values until that call succeeds.
Imports System.Text
Imports Newtonsoft.Json

Namespace Shell
    Public MustInherit Class HiddenItem
        ''' <summary>
        ''' Number of leading bytes that subclasses skip in the item's data before they read their
        ''' own version-specific fields.
        ''' </summary>
        Protected Const HeaderSize As Integer = 8

        Protected _encoding As Encoding

        Protected _hiddenItemId As HiddenItemId

        Protected _id As HiddenId

        Protected _version As UShort

        Protected _name As String

        <JsonConverter(GetType(HexStringJsonConverter))>
        Public ReadOnly Property Id() As HiddenId
            Get
                Return _id
            End Get
        End Property

        Public ReadOnly Property Version() As UShort
            Get
                Return _version
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property

        Public MustOverride Function TryRead() As Boolean

        ''' <summary>
        ''' Name is stored as given with no null check, unlike the other two arguments.
        ''' </summary>
        Public Sub New(hiddenItemId As HiddenItemId, name As String, encoding As Encoding)
            If hiddenItemId Is Nothing Then Throw New ArgumentNullException("hiddenItemId")
            If encoding Is Nothing Then Throw New ArgumentNullException("encoding")
            _hiddenItemId = hiddenItemId
            _name = name
            _encoding = encoding
            _id = hiddenItemId.Id
            _version = hiddenItemId.Version
        End Sub

    End Class
End Namespace
