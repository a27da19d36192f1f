' Parses a drive shell item from a binary reader: a size field, flags, a four-byte name, total
' size, free space, a signature and, for one signature value, a class ID. Read failures are
' reported through DataFormat.ProcessingError and turn into a False result.
Imports System.IO
Imports System.Runtime.InteropServices
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class IDDrive
    Implements IBinaryTryReadable, IIDDrive

    Private _encoding As Text.Encoding

    Public ReadOnly Property Flags As Byte Implements IIDDrive.Flags
        Get
            Return _flags
        End Get
    End Property
    Private _flags As Byte

    Public ReadOnly Property DriveName As String Implements IIDDrive.DriveName
        Get
            Return _driveName
        End Get
    End Property
    Private _driveName As String

    Public ReadOnly Property Size As ULong Implements IIDDrive.Size
        Get
            Return _size
        End Get
    End Property
    Private _size As ULong

    Public ReadOnly Property FreeSpace As ULong Implements IIDDrive.FreeSpace
        Get
            Return _freeSpace
        End Get
    End Property
    Private _freeSpace As ULong

    Public ReadOnly Property Signature As UShort Implements IIDDrive.Signature
        Get
            Return _signature
        End Get
    End Property
    Private _signature As UShort

    Public ReadOnly Property ClsId As Guid? Implements IIDDrive.ClsId
        Get
            Return _clsId
        End Get
    End Property
    Private _clsId As Guid?

    Public Sub New(encoding As Text.Encoding)
        Me._encoding = encoding
    End Sub

    Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead

        Dim size As UShort

        Try

            size = reader.ReadUInt16()

            ' The fixed fields read below take 2 + 1 + 4 + 8 + 8 + 2 = 25 bytes, which is the
            ' minimum passed here; Return Nothing in a Boolean function yields False.
            If DataFormat.Requires(size >= 25, String.Format(Messages.ShellItem_InvalidFormat_x_, size, 25), Messages.IDDrive_MemberName, Messages.IDDrive_SourceFile) Then
                Return Nothing
            End If

            Me._flags = reader.ReadByte()
            ' Four bytes are decoded with the supplied encoding and trailing NUL characters are
            ' trimmed, so "C:\" padded with one NUL becomes "C:\".
            Me._driveName = reader.ReadAnsiString(4, _encoding).TrimEnd(Convert.ToChar(0))
            Me._size = reader.ReadUInt64()
            Me._freeSpace = reader.ReadUInt64()
            Me._signature = reader.ReadUInt16()

            ' Both bytes are tested: 0x0101 gives 0x0100 and 0x01 and reads a GUID, while 0x0102
            ' leaves ClsId Nothing.
            If (_signature And &HFF00) = &H100 Then '0x01

                If (_signature And &HFF) = &H1 Then '0x01

                    Me._clsId = reader.ReadGuid() '0x20

                End If

            End If

            Return True

        Catch ex As Exception
            DataFormat.ProcessingError(ex, Messages.IDDrive_MemberName, Messages.IDDrive_SourceFile)
            Return False
        End Try

    End Function

End Class
End Namespace
