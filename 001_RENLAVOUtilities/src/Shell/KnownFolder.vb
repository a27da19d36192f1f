' Builds, once per process, a map from known-folder GUIDs to display names by reflecting over the
' class's public shared Guid fields and reading each one's DisplayNameAttribute. Lookups go
' through GetDisplayName, which falls back to a formatted resource string naming the GUID.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports RENLAVO.Utilities.Attributes

Namespace Shell
Public NotInheritable Class KnownFolder

    Private Shared ReadOnly folder_names As Dictionary(Of Guid, String)

    Shared Sub New()
        folder_names = New Dictionary(Of Guid, String)()
        For Each field In GetType(KnownFolder).GetFields(Reflection.BindingFlags.[Static] Or Reflection.BindingFlags.[Public])
            If field.FieldType Is GetType(Guid) Then
                Dim value As Guid = CType(field.GetValue(Nothing), Guid)
                Dim displayNameAttribute As RENLAVO.Utilities.Attributes.DisplayNameAttribute = CType(field.GetCustomAttribute(GetType(RENLAVO.Utilities.Attributes.DisplayNameAttribute)), RENLAVO.Utilities.Attributes.DisplayNameAttribute)
                ' Add throws on a repeated GUID, and a field without the attribute yields Nothing
                ' here. Either case fails the type initializer.
                folder_names.Add(value, displayNameAttribute.Name)
            End If
        Next
    End Sub

    Public Shared ReadOnly Property Folders As Dictionary(Of Guid, String)
        Get
            ' Hands out the live dictionary, not a copy.
            Return KnownFolder.folder_names
        End Get
    End Property

    Public Shared Function GetDisplayName(folderId As Guid) As String
        Dim s As String = String.Empty
        If Not KnownFolder.folder_names.TryGetValue(folderId, s) Then
            Return String.Format(My.Resources.GetDisplayNameFolderId, folderId)
        End If
        Return s
    End Function
End Class
End Namespace
