' Checks a release server for a newer build of the calling program. The constructor takes the
' version and file name of the given assembly. IsUpdateAvailable downloads a text file named after
' that file, parses it into version, release date, hash and download URL, and then compares
' versions. Those properties hold parsed values only after a successful check.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Public Class SoftwareUpdate
    ''' <summary>
    ''' The release server's address of a release file, {0} standing for the product.
    ''' </summary>
    Public Const DefaultReleaseServer As String = "https://releases.example/releases/{0}.txt"
    Private ReadOnly _releaseServer As String
    Private ReadOnly _currentVersion As Version
    Private _availableVersion As Version
    Private ReadOnly _productToUpdate As String = String.Empty
    Private _downloadUrl As String = String.Empty
    Private _httpResponseText As String = String.Empty
    Private _sha As String = String.Empty
    Private _releaseDate As DateTime

    ''' <summary>
    ''' The product name is the assembly's file name without its extension, and it replaces the {0}
    ''' placeholder in releaseServer.
    ''' </summary>
    Public Sub New(callingAssembly As Assembly, Optional releaseServer As String = DefaultReleaseServer)
        _releaseServer = releaseServer
        _currentVersion = callingAssembly.GetName().Version
        _productToUpdate = Path.GetFileNameWithoutExtension(callingAssembly.Location)
        _availableVersion = New Version
    End Sub

    Public ReadOnly Property CurrentVersion As Version
        Get
            Return _currentVersion
        End Get
    End Property

    Public ReadOnly Property DownloadUrl As String
        Get
            Return _downloadUrl
        End Get
    End Property

    Public ReadOnly Property AvailableVersion As Version
        Get
            Return _availableVersion
        End Get
    End Property

    Public ReadOnly Property ProductName As String
        Get
            Return _productToUpdate
        End Get
    End Property

    Public ReadOnly Property IsEmptyResponse As Boolean
        Get
            Return String.IsNullOrEmpty(_httpResponseText)
        End Get
    End Property

    Public ReadOnly Property Hash As String
        Get
            Return _sha
        End Get
    End Property

    Public ReadOnly Property ReleaseDate As Date
        Get
            Return _releaseDate
        End Get
    End Property

    Public Function IsUpdateAvailable() As Boolean
        If VerifyAvailabilityStep() Then
            If _availableVersion.CompareTo(_currentVersion) > 0 Then
                Return True
            End If
        End If

        Return False
    End Function


    Public Overrides Function ToString() As String
        Return _availableVersion.ToString()
    End Function

    Private Function VerifyAvailabilityStep() As Boolean
        Try
            Dim urlReleases As String = String.Format(_releaseServer, _productToUpdate)

            Using client As New WebClient()
                _httpResponseText = client.DownloadString(urlReleases)
            End Using
            If Me.TryParseChangelog(_httpResponseText) = False Then Return False
        Catch
            Return False
        End Try

        Return True
    End Function

    Private Function TryParseChangelog(response As String) As Boolean
        If String.IsNullOrEmpty(_httpResponseText) Then Return False

        Try
            Dim usCulture As New CultureInfo("en-US")
            Dim splittedResponse As String()

            ' Empty entries are dropped, so blank lines are ignored. The file must use the
            ' platform's line ending; otherwise it stays one piece and fails the count below.
            splittedResponse = response.Split(New String() {Environment.NewLine},
                                                   StringSplitOptions.RemoveEmptyEntries)

            ' The file must have exactly four lines, in the order version, release date, hash and
            ' download URL. A malformed version makes the Version constructor throw, which the
            ' Catch turns into False.
            If splittedResponse.Count <> 4 Then Return False

            _availableVersion = New Version(splittedResponse(0))
            ' The parse result is ignored, so a date not written as four-digit year, English month
            ' abbreviation and day leaves ReleaseDate at DateTime.MinValue.
            DateTime.TryParseExact(splittedResponse(1), "yyyy MMM dd", usCulture, DateTimeStyles.None, _releaseDate)
            _sha = splittedResponse(2)
            _downloadUrl = splittedResponse(3)
        Catch
            Return False
        End Try

        Return True
    End Function
End Class
