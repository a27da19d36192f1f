' Captures the root-folder identity of a shell item: its type byte, the folder byte at data index
' 1 and, for anything but a file-system directory, a class GUID from the next 16 bytes.
Imports System.Runtime.InteropServices


Namespace Shell
Public Class ItemRootFolder
    Private class_id As Guid
    Private ReadOnly [type] As Byte
    Private ReadOnly folder_value As Byte

    Public Sub New(item As ItemID)
        [type] = CByte(item.Type)
        folder_value = item.Data(1)
        ' Directory items carry no GUID, so ClsId stays Guid.Empty. Other items need at least 18
        ' data bytes or the copy loop throws.
        If item.Type = ItemIDType.FsDirectory Then
            Return
        End If
        Dim destination As Byte() = New Byte(15) {}
        For index As Integer = 0 To 15
            destination(index) = item.Data(index + 2)
        Next
        class_id = New Guid(destination)
    End Sub

    Public ReadOnly Property ClsId As Guid
        Get
            Return class_id
        End Get
    End Property

    Public ReadOnly Property Id As Byte
        Get
            Return [type]
        End Get
    End Property

    Public ReadOnly Property FolderId As Byte
        Get
            Return folder_value
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format(My.Resources.ItemRootFolderToString, Id, FolderId, ClsId)
    End Function

    Public Function GetDisplayName() As String
        ' Returns the same resource text for every instance, whatever its ids.
        Return My.Resources.ItemRootFolderString
    End Function
End Class
End Namespace
