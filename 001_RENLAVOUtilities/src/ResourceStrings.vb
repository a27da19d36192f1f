''' <summary>
''' Stands in for the library's table of hidden strings, which is not part of the sources.
''' It decodes nothing: every id reads as the empty string.
''' </summary>
Friend NotInheritable Class ResourceStrings

    Friend Shared Function hb(id As Integer) As String
        Return String.Empty
    End Function

End Class
