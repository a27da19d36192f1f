' Reads a single serialized property value, either integer-keyed or string-named depending on the
' key type fixed at construction. Each value starts with a byte size; a size of zero marks the end
' of the list and is reported through TerminatorFound with a True result. The typed payload is
' parsed by TypedPropertyValue using the code page handed in, and both read paths finish by
' seeking to the declared end of the value.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Namespace Serialization.PropertyStore
    Public Class SerializedPropertyValue
        Implements IBinaryTryReadable

        Private ReadOnly _codePage As Integer
        Private ReadOnly _keyType As PropertyKeyType

        Private _id As UInteger
        Private _name As String
        ''' <summary>
        ''' Position of the value's size field, recorded by TryRead; both read paths seek to it plus
        ''' _memSize in Finally, so the next value starts at the declared boundary however many
        ''' bytes the payload parse consumed.
        ''' </summary>
        Private _startPos As Long
        Private _terminatorFound As Boolean
        Private _typedProperty As TypedPropertyValue
        ''' <summary>
        ''' Declared byte length of this value, counting its own size field, since the seek adds it
        ''' to _startPos.
        ''' </summary>
        Private _memSize As UInteger
        Private _displayName As String

        Public Sub New(ByVal keyType As PropertyKeyType, ByVal codePage As Integer)
            Me._keyType = keyType
            Me._codePage = codePage
        End Sub

        Public ReadOnly Property Id As UInteger
            Get
                Return Me._id
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return Me._name
            End Get
        End Property
        ''' <summary>
        ''' Settable because the owning storage fills it in after reading, from its per-format key
        ''' map.
        ''' </summary>
        Public Property DisplayName As String
            Get
                Return Me._displayName
            End Get
            Set(value As String)
                Me._displayName = value
            End Set
        End Property
        Public ReadOnly Property KeyType As PropertyKeyType
            Get
                Return Me._keyType
            End Get
        End Property
        Public ReadOnly Property TypedProperty As TypedPropertyValue
            Get
                Return Me._typedProperty
            End Get
        End Property
        <JsonIgnore>
        Public ReadOnly Property TerminatorFound As Boolean
            Get
                Return Me._terminatorFound
            End Get
        End Property

        ''' <summary>
        ''' The start position must be captured before either path reads the size, because each
        ''' path's Finally depends on it.
        ''' </summary>
        Public Function TryRead(ByVal reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
            Me._startPos = reader.BaseStream.Position
            If Me.KeyType = PropertyKeyType.IntegerName Then
                Return Me._TryReadIntegerNameProperty(reader)
            End If

            Return Me._TryReadStringNameProperty(reader)
        End Function
        Private Function _TryReadIntegerNameProperty(ByVal br As BinaryReader) As Boolean
            Dim succeeded As Boolean

            Try
                With Me
                    Me._memSize = br.ReadUInt32()

                    ' Workaround to detect end of serialized property data stream
                    If (Me._memSize = 0UI) Then
                        Me._terminatorFound = True

                        Return True
                    End If
                    Me._id = br.ReadUInt32()
                    Dim reserved = br.ReadByte()
                    ' A non-zero reserved byte fails the read and leaves TypedProperty as Nothing.
                    If (reserved <> 0) Then
                        succeeded = False
                    Else
                        Me._typedProperty = New TypedPropertyValue(Me._codePage)
                        succeeded = Me._typedProperty.TryRead(br)
                    End If
                End With
            Catch ' Ignore any errors
                succeeded = False
            Finally
                ' With a zero size, or when the size read itself throws on a new instance,
                ' _memSize is 0 and the reader returns to the start of the size field.
                br.BaseStream.Seek(offset:=(Me._startPos + CLng(Me._memSize)), origin:=SeekOrigin.Begin)
            End Try

            Return succeeded
        End Function

        Private Function _TryReadStringNameProperty(ByVal br As BinaryReader) As Boolean
            Dim bytesToRead As Integer, bytes() As Byte
            Dim succeeded As Boolean

            Try
                With Me
                    Me._memSize = br.ReadUInt32()

                    ' Workaround to detect end of serialized property data stream
                    If (Me._memSize = 0UI) Then
                        Me._terminatorFound = True

                        Return True
                    Else
                        ' Byte length of the name that follows the reserved byte, not a character
                        ' count.
                        bytesToRead = br.ReadInt32()
                    End If
                    Dim reserved = br.ReadByte()
                    If (reserved <> 0) Then
                        succeeded = False
                    Else
                        bytes = br.ReadBytes(bytesToRead)
                        ' The bytes are decoded as UTF-16 and NUL characters trimmed from both
                        ' ends: six bytes holding "Ab" plus a NUL become "Ab".
                        Me._name = Encoding.Unicode.GetString(bytes).Trim(System.Convert.ToChar(0))

                        Me._typedProperty = New TypedPropertyValue(Me._codePage)
                        succeeded = Me._typedProperty.TryRead(br)
                    End If
                End With
            Catch ' Ignore any errors
                succeeded = False
            Finally
                br.BaseStream.Seek(offset:=(Me._startPos + CLng(Me._memSize)), origin:=SeekOrigin.Begin)
            End Try

            Return succeeded
        End Function

        ''' <summary>
        ''' Integer keys format as "[5]= value ; type" and string keys as "'Name' = value ; type";
        ''' the null-conditional access leaves value and type empty when no payload was read.
        ''' </summary>
        Public Overrides Function ToString() As String
            Select Case Me.KeyType
                Case PropertyKeyType.IntegerName
                    Return String.Format("[{0}]= {1} ; {2}", Me.Id, Me.TypedProperty?.Value, Me.TypedProperty?.Type)

                Case Else ' PropertyKeyType.StringName
                    Return String.Format("'{0}' = {1} ; {2}", Me.Name, Me.TypedProperty?.Value, Me.TypedProperty?.Type)

            End Select
        End Function

    End Class

End Namespace
