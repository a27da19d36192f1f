' Keeps the hidden item's data as an unparsed byte array. TryRead fills it and returns False, not
' an exception, when fetching the data fails.
Imports Newtonsoft.Json

Namespace Shell
    Partial Public Class HiddenItem0E
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            ' Because of the null-conditional ?., a null hiddenItemId gives a null name, so the
            ' base constructor throws ArgumentNullException here.
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Private _data As Byte()
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data() As Byte()
            Get
                Return _data
            End Get
        End Property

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
