' Wraps a URL query hidden item and keeps its payload as unparsed bytes; the base class receives
' the ID, its Id text and the encoding.
Namespace Shell
Public Class HiddenItemUrlQuery

    Inherits HiddenItem

    Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
        MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
    End Sub

    ''' <summary>
    ''' Gets the binary data of the URL query item.
    ''' </summary>
    Public ReadOnly Property Data As Byte()
        Get
            Return _data
        End Get
    End Property
    Private _data As Byte()

    Public Overrides Function TryRead() As Boolean

        Try
            ' Nothing is parsed, so this returns True unless reading the ID's data throws.
            Me._data = _hiddenItemId.Data
            Return True
        Catch
            Return False
        End Try

    End Function

End Class
End Namespace
