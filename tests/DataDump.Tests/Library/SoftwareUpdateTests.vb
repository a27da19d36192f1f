Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The stand-in release server (stubs/ReleaseServer) run on a free loopback port, serving the files
''' of a fresh folder until it is disposed.
''' </summary>
Friend NotInheritable Class ReleaseServerRun
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Address As String
    Private ReadOnly _server As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Address = $"http://127.0.0.1:{port}/releases/{{0}}.txt"
        Dim exe = Path.Combine(Path.GetDirectoryName(New Uri(GetType(ReleaseServerRun).Assembly.CodeBase).LocalPath), "ReleaseServer.exe")
        _server = Process.Start(New ProcessStartInfo("mono", $"""{exe}"" {port} ""{Folder}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        For i = 1 To 100
            Try
                Using client As New TcpClient("127.0.0.1", port) : End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Writes a product's release file: version, date, hash and download address, one a line.
    ''' </summary>
    Public Sub Announce(product As String, version As Version)
        File.WriteAllText(Path.Combine(Folder, product & ".txt"),
                          String.Join(Environment.NewLine, version, "2024 Mar 05", "ab12", "http://127.0.0.1/dd.zip") & Environment.NewLine)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>
''' SoftwareUpdate asks the release server that its caller names for the calling assembly's release file.
''' </summary>
Public Class SoftwareUpdateTests

    <Fact>
    Public Sub ComparesTheReleaseServersVersion()
        Dim library = GetType(Utils.SoftwareUpdate).Assembly
        Dim product = Path.GetFileNameWithoutExtension(library.Location)
        Dim current = library.GetName().Version
        Dim newer = New Version(current.Major, current.Minor + 1, 0, 0)
        Dim server As New ReleaseServerRun()
        Using server
            server.Announce(product, newer)
            Dim update As New Utils.SoftwareUpdate(library, server.Address)
            Assert.True(update.IsUpdateAvailable())
            Assert.Equal(newer, update.AvailableVersion)
            Assert.Equal(New Date(2024, 3, 5), update.ReleaseDate)
            Assert.Equal("ab12", update.Hash)
            Assert.Equal("http://127.0.0.1/dd.zip", update.DownloadUrl)

            server.Announce(product, current)
            update = New Utils.SoftwareUpdate(library, server.Address)
            Assert.False(update.IsUpdateAvailable())
            Assert.False(update.IsEmptyResponse)
        End Using

        ' With the server stopped the check fails, leaving the response empty.
        Dim failed As New Utils.SoftwareUpdate(library, server.Address)
        Assert.False(failed.IsUpdateAvailable())
        Assert.True(failed.IsEmptyResponse)
    End Sub

End Class
