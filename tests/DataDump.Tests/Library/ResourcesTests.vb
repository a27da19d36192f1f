Imports RENLAVO.Utilities

''' <summary>
''' The library's embedded resource sets: a hidden base name and key read as an empty text, and
''' My.Resources gives the format that its caller fills.
''' </summary>
Public Class LibraryResourcesTests

    <Fact>
    Public Sub HiddenAndNamedResourcesAnswer()
        Assert.Equal(String.Empty, UnitStrings.LocalizedText01())
        Dim id As New Guid("0badc0de-0000-4000-8000-000000000001")
        Assert.Contains(id.ToString(), Shell.KnownFolder.GetDisplayName(id))
    End Sub

End Class
