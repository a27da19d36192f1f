' Builds version and title strings from the application's assembly info, and loads a data source
' file on a background thread. SourceLoader.LoadSource stores the path and starts a
' BackgroundWorker. On the worker, Execute identifies the source type, validates the file and
' opens a matching Stream, then stores the stream and its length in fields that the getters
' expose. Status reaches the caller's StatusCallback through SendReport. While the worker is busy
' it goes as progress, and after it finishes it is invoked directly. An exception thrown during
' the load becomes a Failed status, and a finished load becomes Completed.
Imports System.ComponentModel
Imports System.IO
Imports DD.Sources
Imports DD.Sources.Streams
Imports DD.Sources.Streams.Zip
Imports RENLAVO.Utilities.Extensions
Imports Serilog

Friend NotInheritable Class VersionText
    Friend Shared Function GetShortVersion() As String
        Return $"v{My.Application.Info.Version.Major}.{My.Application.Info.Version.Minor}"
    End Function

    Friend Shared Function GetTitle() As String
        Return $"{Application.ProductName} {GetShortVersion()}"
    End Function

    Friend Shared Function GetProductVersionText() As String
        Dim value As String

        ' This reflects the bitness of the running process, not of the operating system.
        If Environment.Is64BitProcess Then
            value = $"{Application.ProductName} {Application.ProductVersion} (64-bit)"
        Else
            value = $"{Application.ProductName} {Application.ProductVersion} (32-bit)"
        End If

        Return value
    End Function
End Class


Friend NotInheritable Class SourceLoader
    Public Delegate Sub StatusCallback(state As SourceMode, message As String)
    Private ReadOnly _worker As BackgroundWorker
    Private ReadOnly _callback As StatusCallback
    ''' <summary>
    ''' These fields are written by Execute on the worker thread. They describe the new source only
    ''' once the Completed status has arrived.
    ''' </summary>
    Private _dataSourceSize As Long
    Private _filename As String = String.Empty
    Private _sourceType As SourceType = SourceType.Unknown
    Private _stream As Stream

    Public Sub New(callback As StatusCallback)
        _callback = callback

        _worker = New BackgroundWorker
        _worker.WorkerReportsProgress = True
        _worker.WorkerSupportsCancellation = True

        ' BackgroundWorker raises ProgressChanged and RunWorkerCompleted through the
        ' synchronization context of the thread that started it, such as a UI thread, so the
        ' callback runs there.
        AddHandler _worker.DoWork, AddressOf Worker_DoWork
        AddHandler _worker.ProgressChanged, AddressOf Worker_UpdateProgress
        AddHandler _worker.RunWorkerCompleted, AddressOf Worker_Completed
    End Sub

    Public Function GetLength() As Long
        Return _dataSourceSize
    End Function

    Public Function GetSourcePath() As String
        Return _filename
    End Function

    Public Function GetSourceType() As SourceType
        Return _sourceType
    End Function

    Public Function GetStream() As Stream
        Return _stream
    End Function

    ''' <summary>
    ''' A call made while a load is still running is ignored, so the running load keeps its path.
    ''' </summary>
    Public Sub LoadSource(filename As String)
        If _worker.IsBusy Then Return
        _filename = filename
        _worker.RunWorkerAsync()
    End Sub

#Region "Worker Thread Callbacks"
    Private Sub Worker_Completed(sender As Object, e As RunWorkerCompletedEventArgs)
        Const successful As Boolean = True
        Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)

        If e.Cancelled Then
            ' Don't send any callbacks at all if cancelled.
            Return
        End If

        ' Any exception thrown in Execute arrives here and is reported as Failed with its message.
        If e.[Error] IsNot Nothing Then
            SendReport(worker, SourceMode.Failed, e.[Error].Message)
        Else
            ' Execute only ever returns True or throws, so a run that reaches this point always
            ' reports Completed.
            Dim result As Boolean = CBool(e.Result)
            If result Then
                If result = successful Then
                    SendReport(worker, SourceMode.Completed)
                End If
            End If
        End If
    End Sub

    Private Sub Worker_UpdateProgress(sender As Object, e As ProgressChangedEventArgs)
        If e.UserState IsNot Nothing Then
            Dim data = DirectCast(e.UserState, ProgressReport)
            _callback.Invoke(data.Status, data.Message)
        End If
    End Sub

    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim worker As BackgroundWorker = DirectCast(sender, BackgroundWorker)
        e.Result = Execute(worker)
    End Sub
#End Region

#Region "Loader Backend Methods"
    Private Sub SendReport(worker As BackgroundWorker, state As SourceMode, Optional message As String = Nothing)
        Dim report As New ProgressReport
        report.Status = state
        report.Message = message

        ' During DoWork the report goes through ReportProgress so the worker delivers it. In
        ' Worker_Completed, IsBusy is already false, so the callback is invoked directly.
        If _worker.IsBusy Then
            _worker.ReportProgress(0, report)
        Else
            _callback.Invoke(state, message)
        End If
    End Sub

    Private Function Execute(worker As BackgroundWorker) As Boolean
        Const successful As Boolean = True
        ' Opening is sent before identification, so the caller sees it even when a later step
        ' throws.
        SendReport(worker, SourceMode.Opening)
        _sourceType = SourceIdentifier.GetSourceType(_filename)
        Select Case _sourceType
            Case SourceType.SplitRaw
                Dim info As New FileInfo(_filename)
                If Not info.Exists Then
                    Throw New FileNotFoundException($"File '{_filename}' not found.")
                ElseIf info.IsZeroLength() Then
                    Throw New IOException($"Can't open '{_filename}'. File is zero-length.")
                ElseIf Not info.CanRead() Then
                    Throw New IOException($"Can't read from '{_filename}'. Permission denied.")
                End If

                ' Only the given file is checked before SegmentedStream is built from that path.
                _stream = New SegmentedStream(_filename)
                _dataSourceSize = _stream.Length

                Return successful
            ' Unknown types are opened as plain files, the same as raw and image sources.
            Case SourceType.Unknown, SourceType.Raw, SourceType.Image
                Dim info As New FileInfo(_filename)
                If Not info.Exists Then
                    Throw New FileNotFoundException($"File '{_filename}' not found.")
                ElseIf info.IsZeroLength() Then
                    Throw New IOException($"Can't open '{_filename}'. File is zero-length.")
                ElseIf Not info.CanRead() Then
                    Throw New IOException($"Can't read from '{_filename}'. Permission denied.")
                End If

                ' FileShare.Read lets other readers open the file while it is open here but
                ' refuses writers.
                _stream = New FileStream(_filename, FileMode.Open, FileAccess.Read, FileShare.Read)
                _dataSourceSize = _stream.Length

                Return successful
            Case SourceType.EnCase
                ' The reader only validates the header and sections and is disposed before a
                ' separate EvfStream opens the file again. These cases fall through to the final
                ' Return True.
                Using image As New EvfImageReader(_filename)
                    If Not image.ValidateHeader() Then Throw New InvalidImageException(image.GetErrorMessage())
                    If Not image.ReadSections() Then Throw New InvalidImageException(image.GetErrorMessage())
                End Using

                _stream = New EvfStream(_filename)
                _dataSourceSize = _stream.Length
            Case SourceType.Expert
                Using image As New Ex01Image(_filename)
                    If Not image.ValidateSource() Then Throw New InvalidImageException(image.GetErrorMessage())
                    If Not image.ReadImage() Then Throw New InvalidImageException(image.GetErrorMessage())
                End Using

                _stream = New Ex01Stream(_filename)
                _dataSourceSize = _stream.Length
            ' Archives get no separate validation here. Any problem surfaces from the ZipStream
            ' constructor or from its Length.
            Case SourceType.Archive
                _stream = New ZipStream(_filename)
                _dataSourceSize = _stream.Length
            Case Else
                ' The source type is logged and then thrown, and Worker_Completed turns the
                ' exception into a Failed status.
                Log.Error("Try called on unsupported data source of type {type}", _sourceType)
                Throw New NotSupportedException($"Can't open '{_filename}'. Unsupported data source type {_sourceType}.")
        End Select

        Return True
    End Function
#End Region

    ''' <summary>
    ''' User state data to pass to the progress report
    ''' </summary>
    Private Structure ProgressReport
        ''' <summary>
        ''' This value is boxed as the progress UserState and unboxed in Worker_UpdateProgress.
        ''' Message stays Nothing for Opening reports.
        ''' </summary>
        Public Status As SourceMode
        Public Message As String
    End Structure
End Class
