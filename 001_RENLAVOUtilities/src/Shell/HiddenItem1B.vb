' Reads a hidden item that carries an application name. In version 0 it skips the 8-byte header
' and a UInt16, then reads a null-terminated Unicode string into ApplicationName. For any other
' version it stores the raw data in Data instead.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
    Partial Public Class HiddenItem1B
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Private _applicationName As String

        Private _data As Byte()
        Public ReadOnly Property ApplicationName() As String
            Get
                Return _applicationName
            End Get
        End Property

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data() As Byte()
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' The method returns False instead of throwing when the reader hits the end of the data or
        ''' the fetch fails.
        ''' </summary>
        Public Overrides Function TryRead() As Boolean
            Try
                Using binaryReader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    binaryReader.Skip(HeaderSize)
                    Select Case MyClass._version
                        Case 0S
                            ' This UInt16 is read and discarded, so the name begins at offset 10.
                            binaryReader.ReadUInt16()
                            _applicationName = binaryReader.ReadNullTerminatedUnicodeString()
                        ' Data is set only on this path, so for version 0 it is left out of the
                        ' JSON output.
                        Case Else
                            _data = _hiddenItemId.Data()
                    End Select
                End Using

                Return True
            Catch
                Return False
            End Try
        End Function

    End Class
End Namespace
