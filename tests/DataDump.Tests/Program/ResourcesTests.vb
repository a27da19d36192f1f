Imports DataDump.Devices

''' <summary>
''' The program's embedded resource sets: the hidden ones read as an empty text, My.Resources and
''' LocalizedResources give the formats that their callers fill, and the forms find their own sets.
''' </summary>
Public Class ProgramResourcesTests

    <Fact>
    Public Sub ResourceClassesAnswer()
        Assert.Equal(String.Empty, StatusResources.GetStatusText1())
        Assert.Equal(String.Empty, MessageResources2.GetMessage1())
        Assert.Equal(String.Empty, ResourceStrings.GetResourceString01())
        Dim header = String.Format(DataDump.Devices.My.Resources.StartupMessage, "v9.8", "HOSTNAME", "USERNAME")
        Assert.Contains("v9.8", header)
        Assert.Contains("USERNAME", header)
        Assert.Contains("7.6", String.Format(LocalizedResources.GetMessageText12(), New Version(7, 6)))
    End Sub

    <Fact>
    Public Sub FormsReadTheirResources()
        OnFormThread(Sub()
                         Using f As New AboutDialog : End Using
                         Using f As New DeviceDialog : End Using
                         Using f As New ErrorDialog : End Using
                         Using f As New UpdateForm : End Using
                     End Sub)
    End Sub

End Class
