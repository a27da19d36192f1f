Imports System.Reflection

Namespace Shell
Partial Public Class GuidMap

    Private NotInheritable Partial Class NameTable
        ''' <summary>
        ''' Fills the table with the shell folder names, then with the names of the format ID
        ''' fields. Where two fields share a value, the first one read keeps its name.
        ''' </summary>
        Private Sub LoadNames()
            For Each folder In ShellFolder.Folders
                _names(folder.Key) = folder.Value
            Next
            For Each field In GetType(FormatId).GetFields(BindingFlags.Static Or BindingFlags.Public)
                Dim id = CType(field.GetValue(Nothing), Guid)
                If Not _names.ContainsKey(id) Then
                    _names.Add(id, field.Name)
                End If
            Next
        End Sub
    End Class

End Class
End Namespace
