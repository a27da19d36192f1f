' Shows a window that checks for a newer release on a BackgroundWorker and writes the outcome into
' a memo. The worker is created in Load and started in Shown. On the worker thread,
' CheckUpdateThread builds the SoftwareUpdate and a fresh StringBuilder, then reports progress
' once so a checking message appears. The completion handler picks one of three Display methods.
' Each of them appends to the shared builder and rewrites the whole memo. Closing calls
' CancelAsync, which only sets a flag. The running check finishes anyway, but its result is then
' marked cancelled and nothing more is shown.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports RENLAVO.Utilities

Friend Class UpdateForm

#Region " Class-level Declarations "

    ''' <summary>
    ''' Stays Nothing until Load, which is why the close handlers test it first.
    ''' </summary>
    Private _Bw As BackgroundWorker

    ''' <summary>
    ''' Created on the worker thread, then appended to by the progress and completion handlers on
    ''' the UI thread.
    ''' </summary>
    Private mAbout As System.Text.StringBuilder
    ''' <summary>
    ''' Read by the completion path and the download button once the check has run.
    ''' </summary>
    Private mUpdate As SoftwareUpdate

#End Region

#Region " Constructor "

    Public Sub New()

        InitializeComponent()
        ' Stays hidden unless DisplayHasUpdate finds a newer version.
        DownloadButton.Visible = False

    End Sub

#End Region

#Region " DevExpress Form Overrides "

    Protected Overrides ReadOnly Property ShowMode() As FormShowMode
        Get
            Return FormShowMode.AfterInitialization
        End Get
    End Property

#End Region

#Region " Internal Event Handlers "

    Private Sub btUpdate_Click(sender As Object, e As EventArgs) Handles DownloadButton.Click
        ' Reachable only after DisplayHasUpdate has shown the button, so mUpdate is set by then.
        Call ShellLauncher.OpenPath(mUpdate.DownloadUrl)

    End Sub

    Private Sub btClose_Click(sender As Object, e As EventArgs) Handles CloseButton.Click

        If _Bw IsNot Nothing AndAlso _Bw.WorkerSupportsCancellation AndAlso _Bw.IsBusy Then
            _Bw.CancelAsync()
        End If

        ' close the form no matter what
        Me.Close()

    End Sub

    Private Sub UpdateForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        If _Bw IsNot Nothing AndAlso _Bw.WorkerSupportsCancellation AndAlso _Bw.IsBusy Then
            _Bw.CancelAsync()
        End If

    End Sub

    Private Sub UpdateForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' create BackgroundWorker instance, set it to support cancellation and add event code.
        _Bw = New BackgroundWorker()
        ' CancelAsync and ReportProgress throw InvalidOperationException unless these flags are
        ' set.
        _Bw.WorkerSupportsCancellation = True
        _Bw.WorkerReportsProgress = True

        ' center form on screen
        Me.CenterToScreen()

        ' disable customization jabber
        BarManager.AllowCustomization = False
        BarManager.AllowQuickCustomization = False

        ' The handlers are attached here, before Shown starts the worker, so no event is missed.
        AddHandler _Bw.DoWork, AddressOf bw_DoWork
        AddHandler _Bw.ProgressChanged, AddressOf bw_ProgressChanged
        AddHandler _Bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted

    End Sub

    ''' <summary>
    ''' Starting the check here lets the form paint first. The IsBusy guard avoids a second
    ''' RunWorkerAsync, which would throw while the worker is running.
    ''' </summary>
    Private Sub UpdateForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Restore the default cursor.
        Cursor = Cursors.Default

        ' Set Focus to Close button.
        CloseButton.Select()

        ' if not already doing it, get some data
        If _Bw.IsBusy <> True Then
            ' this runs everything on the background thread...
            _Bw.RunWorkerAsync()
        End If

    End Sub

#End Region

#Region " BackgroundWorker Event Handlers "

    Private Sub bw_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Const HasUpdate As Boolean = True

        ' A cancelled run means the form is closing, so nothing is displayed.
        If e.Cancelled Then
            Exit Sub
        End If

        ' An exception rethrown by CheckUpdateThread arrives here and is shown as the no-update
        ' message. That message does not read the SoftwareUpdate object.
        If e.Error IsNot Nothing Then
            DisplayNoUpdateAvailable(mUpdate)
            Exit Sub
        End If

        ' The Boolean returned by CheckUpdateThread.
        Dim update = CBool(e.Result)

        If update = False Then
            DisplayUpToDate(mUpdate)
        Else

            If update = HasUpdate Then
                DisplayHasUpdate(mUpdate)
            End If

        End If

    End Sub

    Private Sub bw_DoWork(sender As Object, e As DoWorkEventArgs)

        ' check update on worker thread
        Dim bw As BackgroundWorker = CType(sender, BackgroundWorker)

        ' Set the Cancel property to True if someone clicked cancel.
        e.Result = CheckUpdateThread(bw)
        ' Checked only after the check returns, so cancelling turns a finished result into a
        ' cancelled one.
        If bw.CancellationPending Then
            e.Cancel = True
        End If

    End Sub

    Private Sub bw_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

        ' Runs once on the UI thread after ReportProgress(0), adding two line breaks and the
        ' checking message.
        mAbout.AppendLine.AppendLine()
        mAbout.Append(CreateIndent(2)).AppendLine(LocalizedResources.GetMessageText05())
        DisplayAbout(mAbout)

    End Sub

#End Region

#Region " BackgroundWorker Helpers "

    ''' <summary>
    ''' Writes fixed messages only. It is used after an error and after an empty server response.
    ''' </summary>
    Private Sub DisplayNoUpdateAvailable(update As SoftwareUpdate)

        DownloadButton.Visible = False
        mAbout.AppendLine()
        mAbout.Append(CreateIndent(2)).AppendFormat(LocalizedResources.GetMessageText11()).AppendLine()
        mAbout.Append(CreateIndent(2)).AppendFormat(LocalizedResources.GetMessageText03()).AppendLine().AppendLine()
        mAbout.Append(CreateIndent(2)).AppendFormat(LocalizedResources.GetMessageText10()).AppendLine().AppendLine()
        mAbout.Append(CreateIndent(9)).AppendFormat(LocalizedResources.GetMessageText09())
        DisplayAbout(mAbout)

    End Sub

    Private Function CheckUpdateThread(bw As BackgroundWorker) As Boolean

        Dim result As Boolean = False

        Try

            ' A new builder for each run, so the memo text starts empty.
            mAbout = New System.Text.StringBuilder
            mUpdate = New SoftwareUpdate(System.Reflection.Assembly.GetExecutingAssembly(), Patterns.SingletonBase(Of AppSettings).Instance.GetReleaseServer())

            ' Reported before the server call so the waiting message is visible during it.
            bw.ReportProgress(0)
            result = mUpdate.IsUpdateAvailable()

        Catch

            ' Rethrowing lets the exception reach RunWorkerCompleted as e.Error.
            Throw

        End Try

        Return result

    End Function

    Private Sub DisplayUpToDate(update As SoftwareUpdate)

        DownloadButton.Visible = False
        ' An empty response is shown the same way as a failed check.
        If update.IsEmptyResponse Then
            DisplayNoUpdateAvailable(update)
            Exit Sub
        End If
        mAbout.Append(CreateIndent(2)).AppendFormat(LocalizedResources.GetMessageText08(), update.ProductName).AppendLine().AppendLine()
        mAbout.Append(CreateIndent(9)).AppendFormat(LocalizedResources.GetMessageText12(), update.CurrentVersion).AppendLine()
        DisplayAbout(mAbout)

    End Sub

    Private Sub DisplayHasUpdate(update As SoftwareUpdate)

        DownloadButton.Visible = True
        mAbout.Append(CreateIndent(2)).AppendFormat(LocalizedResources.GetMessageText07(), update.ProductName).AppendLine().AppendLine()
        mAbout.Append(CreateIndent(9)).AppendFormat(LocalizedResources.GetMessageText12(), update.CurrentVersion).AppendLine()
        ' The indents of 2, 4, 9 and 13 spaces line the version, date and hash lines up under one
        ' another.
        mAbout.Append(CreateIndent(4)).AppendFormat(LocalizedResources.GetMessageText01(), update.AvailableVersion).AppendLine().AppendLine()
        mAbout.Append(CreateIndent(9)).AppendFormat(LocalizedResources.GetMessageText06(), update.ReleaseDate.ToLongDateString()).AppendLine()
        mAbout.Append(CreateIndent(13)).AppendFormat(LocalizedResources.GetMessageText04(), update.Hash).AppendLine().AppendLine().AppendLine()
        mAbout.Append(CreateIndent(2)).AppendFormat(LocalizedResources.GetMessageText02())
        DisplayAbout(mAbout)

    End Sub

    ''' <summary>
    ''' For example, CreateIndent(4) returns four spaces, since Chr(32) is the space character.
    ''' </summary>
    Private Function CreateIndent(indent As Integer) As String

        Return New String(Chr(32), indent)

    End Function

    Private Sub DisplayAbout(builder As System.Text.StringBuilder)

        ' Replaces the memo with the whole accumulated text, not just the newest lines.
        ReportMemo.Text = builder.ToString()

    End Sub

#End Region

End Class
