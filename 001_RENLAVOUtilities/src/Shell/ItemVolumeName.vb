' Parses a volume-name shell item: a UTF-8 name read from position 1 up to its terminator, with
' every byte after it kept unparsed in Data.
Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class ItemVolumeName
    Private ReadOnly rf As ItemRootFolder
    Private _name As String = String.Empty
    Private _data As Byte()

    Public Sub New(rootFolder As ItemRootFolder)
        rf = rootFolder
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Data As Byte()
        Get
            ' Returns the stored array itself, so changes made by a caller are seen here. It is
            ' Nothing until ReadFrom runs.
            Return _data
        End Get
    End Property

    Public Sub ReadFrom(data As Byte())
        Try
            Using reader As BinaryReader = New BinaryReader(data.ToMemoryStream())
                reader.BaseStream.Seek(1, SeekOrigin.Begin)
                _name = reader.ReadNullTerminatedAnsiString(65001)
                Me._data = reader.ReadToEnd()
            End Using
        Catch
            Throw
        End Try
    End Sub
End Class
End Namespace
