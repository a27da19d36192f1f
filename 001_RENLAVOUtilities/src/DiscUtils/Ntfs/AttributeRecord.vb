Imports System.IO
Imports System.Text

Namespace DiscUtils.Ntfs
''' <summary>
''' The record of one attribute inside an MFT record. Header: type (4 bytes), record length (4),
''' non-resident flag (1), name length in characters (1), name offset (2), flags (2), attribute
''' id (2). A resident attribute goes on with its value length (4) and value offset (2); its value
''' sits inside the record. A non-resident one keeps its value in clusters elsewhere on the volume.
''' </summary>
Public Class AttributeRecord
    Implements IByteArraySerializable

    Private _recordLength As Integer
    Private _value As Byte()

    Public Property AttributeType As AttributeType
    Public Property Name As String = String.Empty
    Public Property AttributeId As UShort
    Public Property IsNonResident As Boolean

    Public ReadOnly Property Size As Integer Implements IByteArraySerializable.Size
        Get
            Return Me._recordLength
        End Get
    End Property

    ''' <summary>
    ''' The value of a resident attribute. The clusters of a non-resident attribute are not
    ''' part of the MFT record, so its value cannot be read from it.
    ''' </summary>
    Public ReadOnly Property Content As IBuffer
        Get
            If Me.IsNonResident Then
                Throw New NotSupportedException("The value of a non-resident attribute is stored outside the MFT record.")
            End If

            Return New Global.DiscUtils.Streams.StreamBuffer(New MemoryStream(Me._value, False), Global.DiscUtils.Streams.Ownership.Dispose)
        End Get
    End Property

    Public Function ReadFrom(ByVal buffer() As Byte, ByVal offset As Integer) As Integer Implements IByteArraySerializable.ReadFrom
        Me.AttributeType = CType(Utilities.ToUInt32LittleEndian(buffer, offset), AttributeType)
        Me._recordLength = CInt(Utilities.ToUInt32LittleEndian(buffer, offset + &H4))
        Me.IsNonResident = buffer(offset + &H8) <> 0
        Dim nameLength As Integer = buffer(offset + &H9)
        Dim nameOffset As Integer = Utilities.ToUInt16LittleEndian(buffer, offset + &HA)
        Me.AttributeId = Utilities.ToUInt16LittleEndian(buffer, offset + &HE)
        Me.Name = Encoding.Unicode.GetString(buffer, offset + nameOffset, nameLength * 2)

        If Not Me.IsNonResident Then
            Dim valueLength As Integer = CInt(Utilities.ToUInt32LittleEndian(buffer, offset + &H10))
            Dim valueOffset As Integer = Utilities.ToUInt16LittleEndian(buffer, offset + &H14)
            Me._value = New Byte(valueLength - 1) {}
            Array.Copy(buffer, offset + valueOffset, Me._value, 0, valueLength)
        End If

        Return Me._recordLength
    End Function
End Class
End Namespace
