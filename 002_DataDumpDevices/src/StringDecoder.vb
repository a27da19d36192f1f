''' <summary>
''' Stands in for the program's table of hidden strings, which is not part of the sources.
''' It decodes nothing: every id reads as the empty string.
''' </summary>
Friend NotInheritable Class StringDecoder

    Friend Shared Function Decode(id As Integer) As String
        Return String.Empty
    End Function

End Class
