' Parses a byte block into a flag byte, a code page, a URL string and an optional trailing data
' block. The constructor only stores the root folder. The properties keep their defaults until
' ReadFrom has run, and Data stays Nothing when no bytes follow the URL.
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class ShellItemUri
    Private _rootFolder As ItemRootFolder
    Private _codePage As Integer
    Private _data As Byte()
    Private _flag As Byte
    Private _url As String = String.Empty

    Public Sub New(rootFolder As ItemRootFolder)
        _rootFolder = rootFolder
    End Sub

    Public ReadOnly Property CodePage As Integer
        Get
            Return Me._codePage
        End Get
    End Property

    Public ReadOnly Property Data As Byte()
        Get
            Return Me._data
        End Get
    End Property

    Public ReadOnly Property Flag As Byte
        Get
            Return Me._flag
        End Get
    End Property

    Public ReadOnly Property Url As String
        Get
            Return Me._url
        End Get
    End Property


    ''' <summary>
    ''' The layout is: byte 0 skipped, byte 1 the flag, bytes 2 to 5 a little-endian code page, then
    ''' the URL, two skipped bytes, and a length-prefixed block if any bytes remain.
    ''' </summary>
    Public Sub ReadFrom(data As Byte())
        Try
            Using reader As New IO.BinaryReader(data.ToMemoryStream())
                reader.BaseStream.Seek(1,
                                       IO.SeekOrigin.Begin)
                Me._flag = reader.ReadByte()
                Me._codePage = reader.ReadInt32()
                Me._url = reader.ReadNullTerminatedUnicodeString()
                reader.BaseStream.Seek(2,
                                       IO.SeekOrigin.Current)

                ' If the input ends right after the two skipped bytes, Data keeps whatever value
                ' it already had.
                If (reader.BaseStream.Position < reader.BaseStream.Length) Then
                    Dim dataLength As Integer = reader.ReadInt32()
                    ' ReadBytes returns fewer than dataLength bytes if the input ends early.
                    Me._data = reader.ReadBytes(dataLength)
                End If
            End Using
        Catch
            ' Reader is disposed automatically but handle exceptions as you want here 
            Throw
        End Try
    End Sub
End Class
End Namespace
