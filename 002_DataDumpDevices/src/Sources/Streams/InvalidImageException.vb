Namespace Global.DD.Sources.Streams

    ''' <summary>
    ''' Thrown when an image file does not hold the structure its format needs.
    ''' </summary>
    Friend Class InvalidImageException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
