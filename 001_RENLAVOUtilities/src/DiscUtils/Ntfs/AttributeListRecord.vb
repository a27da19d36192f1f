Imports System.IO
Imports System.Text

Namespace DiscUtils.Ntfs
''' <summary>
''' One record of an NTFS attribute list: where one attribute (or one part of it) of a file is
''' stored. Layout: type (4 bytes), record length (2), name length in characters (1), name
''' offset (1), first VCN (8), file reference of the MFT record holding it (8), attribute id (2),
''' then the name in UTF-16.
''' </summary>
Public Class AttributeListRecord
    Implements IByteArraySerializable, IDiagnosticTraceable, IComparable(Of AttributeListRecord)

    Public Property Type As AttributeType
    Public Property Name As String = String.Empty
    Public Property StartVcn As ULong
    Public Property BaseFileReference As ULong
    Public Property AttributeId As UShort

    ''' <summary>
    ''' The fixed part and the name, padded to a multiple of 8 bytes.
    ''' </summary>
    Public ReadOnly Property Size As Integer Implements IByteArraySerializable.Size
        Get
            Return Utilities.RoundUp(&H1A + Me.Name.Length * 2, 8)
        End Get
    End Property

    Public Function ReadFrom(ByVal buffer() As Byte, ByVal offset As Integer) As Integer Implements IByteArraySerializable.ReadFrom
        Me.Type = CType(Utilities.ToUInt32LittleEndian(buffer, offset), AttributeType)
        Dim recordLength As Integer = Utilities.ToUInt16LittleEndian(buffer, offset + &H4)
        Dim nameLength As Integer = buffer(offset + &H6)
        Dim nameOffset As Integer = buffer(offset + &H7)
        Me.StartVcn = Utilities.ToUInt64LittleEndian(buffer, offset + &H8)
        Me.BaseFileReference = Utilities.ToUInt64LittleEndian(buffer, offset + &H10)
        Me.AttributeId = Utilities.ToUInt16LittleEndian(buffer, offset + &H18)
        Me.Name = Encoding.Unicode.GetString(buffer, offset + nameOffset, nameLength * 2)
        ' The stored length, which moves the reader to the next record.
        Return recordLength
    End Function

    ''' <summary>
    ''' NTFS keeps the list ordered by type, then name, then first VCN.
    ''' </summary>
    Public Function CompareTo(ByVal other As AttributeListRecord) As Integer Implements IComparable(Of AttributeListRecord).CompareTo
        Dim result As Integer = Me.Type.CompareTo(other.Type)
        If result = 0 Then result = String.Compare(Me.Name, other.Name, StringComparison.OrdinalIgnoreCase)
        If result = 0 Then result = Me.StartVcn.CompareTo(other.StartVcn)
        Return result
    End Function

    Public Sub Dump(ByVal writer As TextWriter, ByVal indent As String) Implements IDiagnosticTraceable.Dump
        writer.WriteLine(indent & "ATTRIBUTE LIST RECORD")
        writer.WriteLine(indent & "                 Type: " & Me.Type.ToString())
        writer.WriteLine(indent & "                 Size: " & Me.Size)
        writer.WriteLine(indent & "                 Name: " & Me.Name)
        writer.WriteLine(indent & "            Start VCN: " & Me.StartVcn)
        writer.WriteLine(indent & "  Base File Reference: " & Me.BaseFileReference)
        writer.WriteLine(indent & "         Attribute ID: " & Me.AttributeId)
    End Sub
End Class
End Namespace
