' Reads a network share item's name, network type and description from raw item bytes.
Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class ItemNetworkShare
    Private ReadOnly _itemRootDrive As ItemRootFolder
    Private _description As String = String.Empty
    Private _name As String = String.Empty
    Private _networkType As String = String.Empty

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property NetworkType As String
        Get
            Return _networkType
        End Get
    End Property

    Public Sub New(rootFolder As ItemRootFolder)
        _itemRootDrive = rootFolder
    End Sub

    Public Sub ReadFrom(data As Byte())

        Try

            Using reader As New BinaryReader(data.ToMemoryStream())

                ' The first three bytes are skipped; the strings that follow are NUL-terminated,
                ' read in code page 65001 (UTF-8), and must come in this fixed order.
                reader.BaseStream.Seek(3, SeekOrigin.Begin)

                Me._name = reader.ReadNullTerminatedAnsiString(65001)
                Me._networkType = reader.ReadNullTerminatedAnsiString(65001)
                Me._description = reader.ReadNullTerminatedAnsiString(65001)

            End Using

        Catch
            ' Any exception from reading is rethrown to the caller with its original stack.
            Throw
        End Try

    End Sub

End Class
End Namespace
