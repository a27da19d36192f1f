Imports Newtonsoft.Json

Namespace Shell
<DebuggerDisplay("Type = {Type}, Length: {Length}")>
Public Class ItemID

    Private _data As Byte()

    Public Sub New(data As Byte())
        Me.Data = data
    End Sub

    ''' <summary>
    ''' Gets the type of this item, taken from the first byte of its data.
    ''' </summary>
    <JsonConverter(GetType(HexStringJsonConverter))>
    Public ReadOnly Property Type As ItemIDType
        Get
            ' Throws when Data is Nothing or empty. Unlike Length, Type does not handle a missing
            ' first byte.
            Return CType(Data(0), ItemIDType)
        End Get
    End Property

    ''' <summary>
    ''' Gets the length of this item in bytes, including the two bytes of the size field.
    ''' </summary>
    Public ReadOnly Property Length As UShort
        Get
            If Data Is Nothing Then
                Return 0
            End If
            ' Adds the two-byte size field, so 20 data bytes give 22. Data longer than 65533 bytes
            ' makes CUShort throw.
            Return CUShort(Data.Length + 2)
        End Get
    End Property

    Public Property Data As Byte()
        Get
            Return _data
        End Get
        Set(value As Byte())
            _data = value
        End Set
    End Property

End Class
End Namespace
