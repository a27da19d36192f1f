' Parses one hidden item block. After skipping the shared header, version 0 data is read as a
' serialized property store, and any other version keeps the whole raw block in Data. TryRead
' turns any read failure into False instead of throwing.
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Shell
Imports RENLAVO.Utilities.Serialization.PropertyStore
Imports Newtonsoft.Json

Namespace Shell
    Public Class HiddenItem27
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Public Property PropertyStore As SerializedPropertyStorage

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data As Byte()

        Public Overrides Function TryRead() As Boolean
            Try
                Using br As New IO.BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    br.Skip(HeaderSize)
                    Select Case _version
                        Case 0
                            ' The store reads from the reader's current position, which is just
                            ' past the header.
                            PropertyStore = New SerializedPropertyStorage(br, _encoding)
                        Case Else
                            _Data = _hiddenItemId.Data
                    End Select
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

    End Class
End Namespace
