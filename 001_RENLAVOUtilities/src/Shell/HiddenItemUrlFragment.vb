Imports System.IO
Imports Newtonsoft.Json
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class HiddenItemUrlFragment

    Inherits HiddenItem

    Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
        MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
    End Sub

    ''' <summary>
    ''' Gets the Unicode string of the URL fragment.
    ''' </summary>
    Public ReadOnly Property Fragment As String
        Get
            Return _fragment
        End Get
    End Property
    Private _fragment As String

    ''' <summary>
    ''' Gets the binary data of the URL fragment item if the fragment string is <see langword="null"/> or could not be read.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public ReadOnly Property Data As Byte()
        Get
            Return _data
        End Get
    End Property
    Private _data As Byte()

    Public Overrides Function TryRead() As Boolean

        Try

            ' Only version 0 is parsed into Fragment. Any other version keeps the raw item bytes
            ' in Data and leaves Fragment as Nothing.
            Using reader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())

                reader.Skip(HeaderSize) 'Skip type and unknown data.

                Select Case _version

                    Case 0
                        ' Consumes the two bytes before the string; their value is not checked.
                        reader.ReadUInt16() '0x0000
                        _fragment = reader.ReadNullTerminatedUnicodeString()

                    Case Else
                        _data = _hiddenItemId.Data

                End Select

            End Using

            Return True

        Catch
            Return False
        End Try

    End Function

End Class
End Namespace
