#If COMPILEPOWERPACK OrElse COMPILEDPOWERSTART OrElse COMPILERPOWERSTART Then
Namespace Shell
    Partial Public Class PropertyKeyMap

        Partial Private NotInheritable Class PropertyNameCache
            ''' <summary>
            ''' Fills the map with the canonical names of common property keys: the file system
            ''' set (FMTID_Storage) and the summary information set.
            ''' </summary>
            Private Sub EnsureInitializeCore()
                ' Each key pairs a format ID with a property ID, so the same number names
                ' different properties in each set. For example, ID 2 is
                ' System.ItemFolderNameDisplay under Storage but System.Title under
                ' SummaryInformation.
                Dim storage = FormatId.Storage
                Dim summary = FormatId.SummaryInformation
                ' Assigning through the indexer sets each name under its key, so filling the map
                ' again gives the same names.
                _shellpropertymap((storage, 2UI)) = "System.ItemFolderNameDisplay"
                _shellpropertymap((storage, 4UI)) = "System.ItemTypeText"
                _shellpropertymap((storage, 10UI)) = "System.ItemNameDisplay"
                _shellpropertymap((storage, 12UI)) = "System.Size"
                _shellpropertymap((storage, 13UI)) = "System.FileAttributes"
                _shellpropertymap((storage, 14UI)) = "System.DateModified"
                _shellpropertymap((storage, 15UI)) = "System.DateCreated"
                _shellpropertymap((storage, 16UI)) = "System.DateAccessed"
                ' These summary information IDs run from 2 to 6 with no gaps: Title, Subject,
                ' Author, Keywords, Comment.
                _shellpropertymap((summary, 2UI)) = "System.Title"
                _shellpropertymap((summary, 3UI)) = "System.Subject"
                _shellpropertymap((summary, 4UI)) = "System.Author"
                _shellpropertymap((summary, 5UI)) = "System.Keywords"
                _shellpropertymap((summary, 6UI)) = "System.Comment"
            End Sub
        End Class

    End Class
End Namespace
#End If
