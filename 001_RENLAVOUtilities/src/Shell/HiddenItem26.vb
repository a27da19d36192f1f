' Parses a hidden item whose layout depends on its version. Version 0 holds a serialized property
' store, read with the item's encoding. Version 1 holds file attributes followed by created,
' modified and accessed FILETIMEs. Any other version keeps the raw bytes in Data. Only the fields
' for the version that was read get set.
Imports System.IO
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Serialization.PropertyStore
Imports Newtonsoft.Json

Namespace Shell
    Partial Public Class HiddenItem26
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        ''' <summary>
        ''' This field is nullable so that version 0 and unknown-version items, which carry no
        ''' attributes, leave it out of the JSON output.
        ''' </summary>
        Private _fileAttributes As FileAttributes?

        Private _createdTime As DateTime

        Private _modifiedTime As DateTime

        Private _accessedTime As DateTime

        Private _propertyStore As SerializedPropertyStorage

        Private _data As Byte()
        ''' <summary>
        ''' Null for any version other than 1. The non-nullable timestamps, by contrast, still
        ''' appear with default values.
        ''' </summary>
        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property FileAttributes() As FileAttributes?
            Get
                Return _fileAttributes
            End Get
            Set(value As FileAttributes?)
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
        Public Property PropertyStore() As SerializedPropertyStorage
            Get
                Return _propertyStore
            End Get
            Set(value As SerializedPropertyStorage)
                _propertyStore = value
            End Set
        End Property

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data() As Byte()
            Get
                Return _data
            End Get
        End Property

        ''' <summary>
        ''' Reading starts at offset 8 for both known versions. Any parse failure, including an
        ''' exception from the property store constructor, makes the method return False.
        ''' </summary>
        Public Overrides Function TryRead() As Boolean
            Try
                Using binaryReader As New BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    binaryReader.Skip(HeaderSize)
                    Select Case MyClass._version
                        Case 0S
                            ' The property store reads from the shared reader at its current
                            ' position, just after the header, and is given _encoding for its
                            ' strings.
                            PropertyStore = New SerializedPropertyStorage(binaryReader, _encoding)
                        Case 1S
                            ' Version 1 uses the same layout as version 1 of HiddenItem25:
                            ' attributes at offset 8, then three 8-byte times at 12, 20 and 28,
                            ' for 36 bytes in total.
                            FileAttributes = CType(binaryReader.ReadInt32(), System.IO.FileAttributes)
                            CreatedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                            ModifiedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                            AccessedTime = DateConverter.FromFiletime(binaryReader.ReadInt64())
                        ' PropertyStore and FileAttributes stay Nothing on this path, so only Data
                        ' appears in the JSON output.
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
