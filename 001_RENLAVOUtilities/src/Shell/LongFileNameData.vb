' Reads the extension block that holds a shell item's long name and its creation and access times,
' starting at the offset given at construction. TryRead moves the supplied reader to that offset
' and leaves it positioned after the name. ItemPathComponent calls it with a reader over the whole
' item.
Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell
<DebuggerDisplay("Name = {Name}")>
Public Class LongFileNameData
    Implements IBinaryTryReadable

    Private ReadOnly offset As Long

    Private _accessed As DateTime

    Private _created As DateTime

    Private _name As String

    Private ver As Integer


    Public Sub New(offset As Long)
        Me.offset = offset
    End Sub

    Public ReadOnly Property Accessed As DateTime
        Get
            Return _accessed
        End Get
    End Property

    Public ReadOnly Property Created As DateTime
        Get
            Return _created
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Version As Integer
        Get
            Return ver
        End Get
    End Property


    Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
        If reader Is Nothing Then
            Throw New ArgumentNullException("reader")
        End If
        Try
            ' Layout from the block start: a 2-byte version and a 4-byte signature. Only when the
            ' signature matches do the created and accessed DOS timestamps follow at +6 and +10,
            ' with the name offset at +14.
            reader.BaseStream.Position = offset
            ver = reader.ReadInt16()
            Dim signature As Integer = reader.ReadInt32()
            If signature.Equals(HiddenId.IdFolderEx) Then

                _created = DateConverter.FromWinDos(reader.ReadUInt32())
                _accessed = DateConverter.FromWinDos(reader.ReadUInt32())
                Dim nameOffset As Short = reader.ReadInt16()
                ' The name offset counts from two bytes before the block start: offset 20 with
                ' nameOffset 46 puts the name at position 64.
                reader.BaseStream.Position = offset - 2 + nameOffset
                _name = reader.ReadNullTerminatedUnicodeString()

                Return True
            End If

            ' A wrong signature or any read error gives False, though Version may already be set.
            ' Only a null reader throws.
            Return False
        Catch

            Return False
        End Try
    End Function

End Class
End Namespace
