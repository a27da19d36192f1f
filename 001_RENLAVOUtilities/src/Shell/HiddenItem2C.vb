' Wraps a hidden item block whose layout is not decoded. TryRead copies the whole block, header
' included, into Data and returns True, or returns False if reading the source data throws.
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Shell
Imports Newtonsoft.Json

Namespace Shell
    Public Class HiddenItem2C
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Public ReadOnly Property Data As Byte()

        Public Overrides Function TryRead() As Boolean
            Try
                _Data = _hiddenItemId.Data
                Return True
            Catch
                Return False
            End Try
        End Function

    End Class
End Namespace
