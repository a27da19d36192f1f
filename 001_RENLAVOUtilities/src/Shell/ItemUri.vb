' Parses a URI shell item: a flag byte, a 32-bit code page and a null-terminated UTF-16 URL. A
' fragment may follow in an optional extra-data block, found through the item's final two bytes,
' which ExtraUriData reads from the same reader. Properties keep zero or empty values for whatever
' ReadFrom did not reach.
Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell
Public Class ItemUri
    Private ReadOnly rf As ItemRootFolder
    Private cp As Integer
    Private flag_value As Byte
    Private fragment_value As String = String.Empty
    Private url_value As String = String.Empty

    Public Sub New(rootFolder As ItemRootFolder)
        rf = rootFolder
    End Sub

    Public ReadOnly Property CodePage As Integer
        Get
            Return cp
        End Get
    End Property

    Public ReadOnly Property Flag As Byte
        Get
            Return flag_value
        End Get
    End Property

    Public ReadOnly Property Fragment As String
        Get
            Return fragment_value
        End Get
    End Property

    Public ReadOnly Property Url As String
        Get
            Return url_value
        End Get
    End Property

    Public Sub ReadFrom(data As Byte())
        ' The empty Catch swallows every exception, so a truncated item yields partial results
        ' instead of an error.
        Try
            Using reader As BinaryReader = New BinaryReader(data.ToMemoryStream())
                reader.BaseStream.Seek(1, SeekOrigin.Begin)
                flag_value = reader.ReadByte()
                ' The URL is decoded as UTF-16 whatever code page this field holds.
                cp = reader.ReadInt32()
                url_value = reader.ReadNullTerminatedUnicodeString()

                reader.BaseStream.Seek(-2, SeekOrigin.[End])
                Dim extraDataOffset As Integer = reader.ReadInt16()
                ' A zero or negative trailer means there is no extra block, so Fragment stays
                ' empty.
                If extraDataOffset <= 0 Then
                    Exit Sub
                End If
                Dim extraUriData = New ExtraUriData(extraDataOffset)
                extraUriData.ReadFrom(reader)
                fragment_value = extraUriData.Fragment
            End Using
        Catch
        End Try
    End Sub
End Class
End Namespace
