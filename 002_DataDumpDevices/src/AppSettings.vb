' Holds the application's user settings in memory, backed by an XmlConfig store. The constructor
' creates the store and then overwrites each field's default with any saved value, so a field
' initializer only takes effect when its key is absent. Each setter updates its field and writes
' the value straight through to the store under a fixed key, while each getter returns the cached
' field. The release server is the exception: it is read from the store on every call.
Imports RENLAVO.Utilities.Configuration
Imports RENLAVO.Utilities.Patterns

Friend NotInheritable Class AppSettings
    Inherits SingletonBase(Of AppSettings)

    ''' <summary>
    ''' Created once in the constructor and shared by every setter, by LoadSavedSettings and by
    ''' GetReleaseServer.
    ''' </summary>
    Private ReadOnly _config As XmlConfig
    ''' <summary>
    ''' These defaults apply only when the store has no saved value. For example, with no
    ''' MaxHistoryItems key, GetFilterIndex returns 12.
    ''' </summary>
    Private _hashAlgorithmIndex As Integer = 1
    Private _saveFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    Private _exportFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    Private _filterIndex As Integer = 12
    Private _paletteName As String = "GitHub"

    Public Function GetHashAlgorithmIndex() As Integer
        Return _hashAlgorithmIndex
    End Function

    Public Sub SetHashAlgorithmIndex(value As Integer)
        _hashAlgorithmIndex = value
        ' The value is stored under the key DataBufferSizeInMB, the same key LoadSavedSettings
        ' reads back into this field, so the two must stay in step.
        _config.SetValue("DataBufferSizeInMB", _hashAlgorithmIndex)
    End Sub

    Public Function GetFolderPath() As String
        Return _saveFolder
    End Function

    Public Sub SetFolderPath(value As String)
        _saveFolder = value
        _config.SetValue("SaveFolder", _saveFolder)
    End Sub

    Public Function GetOutputFolder() As String
        Return _exportFolder
    End Function

    Public Sub SetOutputFolder(value As String)
        _exportFolder = value
        _config.SetValue("ExportFolder", _exportFolder)
    End Sub

    Public Function GetFilterIndex() As Integer
        Return _filterIndex
    End Function

    Public Sub SetFilterIndex(value As Integer)
        _filterIndex = value
        _config.SetValue("MaxHistoryItems", _filterIndex)
    End Sub

    Public Function GetPaletteName() As String
        Return _paletteName
    End Function

    Public Sub SetPaletteName(value As String)
        _paletteName = value
        _config.SetValue("UpdateSource", _paletteName)
    End Sub

    ''' <summary>
    ''' The release server's address of a release file ({0} is the product), read at each check.
    ''' </summary>
    Public Function GetReleaseServer() As String
        Return _config.GetString("ReleaseServer", RENLAVO.Utilities.SoftwareUpdate.DefaultReleaseServer)
    End Function

    Private Sub New()
        ' The store must exist before LoadSavedSettings runs, because every read there goes
        ' through _config.
        _config = New XmlConfig()
        LoadSavedSettings()
    End Sub

    Private Sub LoadSavedSettings()
        _hashAlgorithmIndex = _config.GetInt32("DataBufferSizeInMB", _hashAlgorithmIndex)
        _saveFolder = _config.GetString("SaveFolder", _saveFolder)
        _exportFolder = _config.GetString("ExportFolder", _exportFolder)
        _filterIndex = _config.GetInt32("MaxHistoryItems", _filterIndex)
        _paletteName = _config.GetString("UpdateSource", _paletteName)
    End Sub
End Class
