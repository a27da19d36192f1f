' Parses one serialized property storage from a binary stream as soon as it is constructed: a
' size, a version, a format identifier, then a run of property values until the declared size is
' used up or a value ends the run. The format identifier decides whether values are keyed by
' integer id or by string name, and integer-keyed values get display names looked up per id. A
' zero size, a wrong version or any read error sets TerminatorFound, which the enclosing store
' uses to stop reading storages.
Imports System.IO
Imports Newtonsoft.Json
Imports RENLAVO.Utilities.Shell

Namespace Serialization.PropertyStore
    <DebuggerDisplay("FmtId = {FormatId}, Name = {DisplayName}")>
    Public Class SerializedPropertyStorage
        ''' <summary>
        ''' Code page of the caller's encoding, passed to every value so that its typed value
        ''' decodes text with it.
        ''' </summary>
        Private ReadOnly _codePage As Integer
        Private ReadOnly _properties As List(Of SerializedPropertyValue)

        Private _formatId As Guid
        Private _displayName As String
        Private _version As UInteger
        Private _terminatorFound As Boolean

        ''' <summary>
        ''' Parsing happens here, so the reader must already sit on the storage's size field; the
        ''' object is not read again afterwards.
        ''' </summary>
        Public Sub New(ByVal br As BinaryReader, ByVal encoding As Text.Encoding)
            Me._codePage = encoding.CodePage
            Me._properties = New List(Of SerializedPropertyValue)

            With Me
                ._Load(br)
            End With
        End Sub


        Public ReadOnly Property FormatId As Guid
            Get
                Return Me._formatId
            End Get
        End Property
        Public ReadOnly Property DisplayName As String
            Get
                Return Me._displayName
            End Get
        End Property
        <JsonConverter(GetType(HexStringJsonConverter))>
        Public ReadOnly Property Version As UInteger
            Get
                Return Me._version
            End Get
        End Property
        Public ReadOnly Property Properties As List(Of SerializedPropertyValue)
            Get
                Return Me._properties
            End Get
        End Property
        ''' <summary>
        ''' Only the user-defined properties format uses string names; every other format identifier
        ''' yields integer ids.
        ''' </summary>
        Private Function _PropertyKeyType(ByVal fmtId As Guid) As PropertyKeyType
            Select Case fmtId
                Case Shell.FormatId.UserDefinedProperties
                    Return PropertyKeyType.StringName

                Case Else
                    Return PropertyKeyType.IntegerName

            End Select
        End Function

        <JsonIgnore>
        Public ReadOnly Property TerminatorFound As Boolean
            Get
                Return Me._terminatorFound
            End Get
        End Property

        Private Sub _Load(ByVal br As BinaryReader)
            Dim pos As Long
            Dim sValueEndPos As Long
            Dim storageSize As Integer
            Dim value As SerializedPropertyValue
            Dim keyType As PropertyKeyType

            ' The size counts from the start of its own field, so pos is taken before reading it:
            ' pos 100 and size 40 give an end position of 140.
            pos = br.BaseStream.Position
            Try
                storageSize = br.ReadInt32()

                ' End of serialized property data stream
                If storageSize = 0 Then
                    Me._terminatorFound = True

                    Exit Sub
                Else
                    sValueEndPos = pos + CLng(storageSize)
                End If
                Me._version = br.ReadUInt32()

                ' A version other than the expected constant is treated like end of data; Finally
                ' still skips to the declared end.
                If Me._version <> &H53505331UI Then
                    Me._terminatorFound = True

                    Exit Sub
                End If

                ' Serialized property identifier
                Me._formatId = New Guid(br.ReadBytes(16))
                Me._displayName = GuidMap.GetDisplayName(Me.FormatId)

                ' A lookup result equal to this placeholder is stored as Nothing instead.
                If Me._displayName = "{REDACTED_FORMAT_STRING}" Then
                    Me._displayName = Nothing
                End If

                keyType = Me._PropertyKeyType(Me.FormatId)
                ' The loop reads at least one value before comparing against the end position, and
                ' leaves without adding a value that failed or reported its own zero-size
                ' terminator.
                Do
                    value = New SerializedPropertyValue(keyType, [codePage]:=Me._codePage)
                    If Not value.TryRead(br) OrElse value.TerminatorFound Then
                        Exit Do
                    End If
                    If keyType = PropertyKeyType.IntegerName Then
                        value.DisplayName = PropertyKeyMap.GetDisplayName(Me.FormatId, value.Id)
                        If value.DisplayName = "{REDACTED_FORMAT_STRING}" Then
                            ' An id with no known name is reported through DebugHelper and given
                            ' the placeholder text as its display name.
                            DebugHelper.ReportUnknownPropertyKey(Me.FormatId, value.Id)
                            value.DisplayName = "{REDACTED_FORMAT_STRING}"
                        End If
                    End If
                    Me.Properties.Add(item:=value)
                Loop While br.BaseStream.Position < sValueEndPos
            Catch ' Ignore any errors
                ' Read errors are swallowed and treated as end of data, so the enclosing store
                ' stops after this storage.
                Me._terminatorFound = True
            Finally
                ' Seeks only forward: with a zero size sValueEndPos stays 0 and nothing moves, and
                ' a reader already past the end is not moved back.
                If sValueEndPos > 0 AndAlso br.BaseStream.Position < sValueEndPos Then
                    br.BaseStream.Position = sValueEndPos
                End If
            End Try
        End Sub

    End Class

End Namespace
