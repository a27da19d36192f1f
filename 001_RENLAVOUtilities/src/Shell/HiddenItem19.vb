' Parses a hidden item that holds two GUIDs, one for the shell folder and one for the view. In
' version 0 the GUIDs are read after the 8-byte header and wrapped in GuidFolder objects. For any
' other version the whole data is kept raw in Data, and ShellFolder and View stay Nothing.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
    Partial Public Class HiddenItem19
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Private _shellFolder As GuidFolder

        Private _view As GuidFolder

        Private _data As Byte()
        Public ReadOnly Property ShellFolder() As GuidFolder
            Get
                Return _shellFolder
            End Get
        End Property

        Public ReadOnly Property View() As GuidFolder
            Get
                Return _view
            End Get
        End Property

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data() As Byte()
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' Any exception, such as data that is too short for the reader, makes the method return
        ''' False. The Using block still disposes the reader on the early Return False paths.
        ''' </summary>
        Public Overrides Function TryRead() As Boolean
            Try
                Using binaryReader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    binaryReader.Skip(HeaderSize)
                    Select Case MyClass._version
                        Case 0S
                            ' Each GUID takes 16 bytes. Version 0 therefore needs bytes 8–23 for
                            ' the folder and 24–39 for the view.
                            If Not binaryReader.CanRead(16) Then
                                Return False
                            End If

                            Dim shellFolderId As Guid = binaryReader.ReadGuid()
                            _shellFolder = New GuidFolder(shellFolderId)
                            ' If this check fails, the method returns False but _shellFolder stays
                            ' set from the first GUID.
                            If Not binaryReader.CanRead(16) Then
                                Return False
                            End If

                            Dim viewId As Guid = binaryReader.ReadGuid()
                            _view = New GuidFolder(viewId)
                        ' Unknown versions keep the whole data, header included, so that nothing
                        ' is lost.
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
