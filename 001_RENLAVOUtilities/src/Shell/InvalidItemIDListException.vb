Namespace Shell
''' <summary>
''' The exception thrown when an item ID list cannot be read from its bytes.
''' </summary>
Public Class InvalidItemIDListException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
End Namespace
