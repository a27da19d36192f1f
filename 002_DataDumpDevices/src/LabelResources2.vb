''' <summary>
''' Seven shared label accessors, each returning a fixed empty literal. The class holds no state and
''' cannot be inherited, so callers need no instance or setup to read any label.
''' </summary>
Friend NotInheritable Class LabelResources2

    Friend Shared Function GetLabel1() As String
        Return ""
    End Function

    Friend Shared Function GetLabel2() As String
        Return ""
    End Function

    Friend Shared Function GetLabel3() As String
        Return ""
    End Function

    Friend Shared Function GetLabel4() As String
        Return ""
    End Function

    Friend Shared Function GetLabel5() As String
        Return ""
    End Function

    Friend Shared Function GetLabel6() As String
        Return ""
    End Function

    Friend Shared Function GetLabel7() As String
        Return ""
    End Function

End Class
