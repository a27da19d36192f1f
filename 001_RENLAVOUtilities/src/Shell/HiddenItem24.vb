' Keeps the hidden item's data as unparsed bytes. TryRead fills the Data property from the
' HiddenItemId and returns False if that throws.
Namespace Shell
    Partial Public Class HiddenItem24
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Private _data As Byte()
        Public ReadOnly Property Data() As Byte()
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' Before a successful call, Data returns Nothing.
        ''' </summary>
        Public Overrides Function TryRead() As Boolean
            Try
                _data = _hiddenItemId.Data()
                Return True
            Catch
                Return False
            End Try
        End Function

    End Class
End Namespace
