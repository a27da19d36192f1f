Imports RENLAVO.Utilities.Configuration
Imports RENLAVO.Utilities.Patterns

Friend NotInheritable Class AppSettings
    Inherits SingletonBase(Of AppSettings)

    Private ReadOnly _config As XmlConfig
    Private _dataBufferSizeInMB As Integer = 1
    Private _saveFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    Private _exportFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    Private _maxHistoryItems As Integer = 12
    ''' <summary>
    ''' The field initializers act as defaults. LoadSavedSettings passes them as fallbacks for keys
    ''' missing from the XML file.
    ''' </summary>
    Private _updateSource As String = "GitHub"

    Public Function GetMode() As Integer
        Return _dataBufferSizeInMB
    End Function

    ''' <summary>
    ''' Each setter writes to the configuration at once. Values are stored as given, without range
    ''' checks.
    ''' </summary>
    Public Sub SetMode(value As Integer)
        _dataBufferSizeInMB = value
        _config.SetValue("DataBufferSizeInMB", _dataBufferSizeInMB)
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

    Public Function GetLimit() As Integer
        Return _maxHistoryItems
    End Function

    Public Sub SetLimit(value As Integer)
        _maxHistoryItems = value
        _config.SetValue("MaxHistoryItems", _maxHistoryItems)
    End Sub

    Public Function GetDefaultName() As String
        Return _updateSource
    End Function

    Public Sub SetDefaultName(value As String)
        _updateSource = value
        _config.SetValue("UpdateSource", _updateSource)
    End Sub

    ''' <summary>
    ''' The release server's address of a release file ({0} is the product), read at each check.
    ''' </summary>
    Public Function GetReleaseServer() As String
        Return _config.GetString("ReleaseServer", RENLAVO.Utilities.SoftwareUpdate.DefaultReleaseServer)
    End Function

    ''' <summary>
    ''' The constructor is private, so instances are created only inside this class.
    ''' </summary>
    Private Sub New()
        _config = New XmlConfig()
        LoadSavedSettings()
    End Sub

    Private Sub LoadSavedSettings()
        _dataBufferSizeInMB = _config.GetInt32("DataBufferSizeInMB", _dataBufferSizeInMB)
        _saveFolder = _config.GetString("SaveFolder", _saveFolder)
        _exportFolder = _config.GetString("ExportFolder", _exportFolder)
        _maxHistoryItems = _config.GetInt32("MaxHistoryItems", _maxHistoryItems)
        _updateSource = _config.GetString("UpdateSource", _updateSource)
    End Sub
End Class
