' Parses a hidden item holding file attributes and timestamps. After the 8-byte header it always
' reads a 4-byte attributes value. Version 0 then reads created and modified FILETIMEs, and
' version 1 adds an accessed time. Other versions keep the whole data raw in Data.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports Newtonsoft.Json

Namespace Shell
    Partial Public Class HiddenItem25
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Private _fileAttributes As FileAttributes

        Private _createdTime As DateTime

        Private _modifiedTime As DateTime

        Private _accessedTime As DateTime

        Private _data As Byte()
        Public Property FileAttributes() As FileAttributes
            Get
                Return _fileAttributes
            End Get
            Set(value As FileAttributes)
                _fileAttributes = value
            End Set
        End Property

        Public Property CreatedTime() As DateTime
            Get
                Return _createdTime
            End Get
            Set(value As DateTime)
                _createdTime = value
            End Set
        End Property

        Public Property ModifiedTime() As DateTime
            Get
                Return _modifiedTime
            End Get
            Set(value As DateTime)
                _modifiedTime = value
            End Set
        End Property

        Public Property AccessedTime() As DateTime
            Get
                Return _accessedTime
            End Get
            Set(value As DateTime)
                _accessedTime = value
            End Set
        End Property

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data() As Byte()
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' Layout after the header: attributes at offset 8, created at 12, modified at 20, and for
        ''' version 1 accessed at 28. A version 1 item therefore needs 36 bytes. On a short buffer
        ''' the reader throws and the method returns False, but properties assigned before the
        ''' failure keep their new values.
        ''' </summary>
        Public Overrides Function TryRead() As Boolean
            Try
                Using binaryReader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    binaryReader.Skip(HeaderSize)
                    ' This runs before the version switch, so FileAttributes is set even for
                    ' unknown versions that fall through to raw Data.
                    FileAttributes = CType(binaryReader.ReadInt32(), System.IO.FileAttributes)
                    Select Case MyClass._version
                        ' Version 0 has no accessed time, so AccessedTime stays at the default
                        ' DateTime.
                        Case 0S
                            CreatedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                            ModifiedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                        Case 1S
                            CreatedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                            ModifiedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                            AccessedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                        ' For unknown versions the timestamps stay at their defaults, and only
                        ' FileAttributes and Data are set.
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
