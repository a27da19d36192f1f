' Copies a byte range of a caller-supplied stream into a new file on a BackgroundWorker,
' optionally hashing the same bytes as they pass, and supports pause, resume and cancel. Begin
' records the range and starts the worker. The worker's CopyRange reads fixed-size blocks, feeds
' each to the hash engine, writes it, and reports the position through Update. Update either
' marshals a JobReport through ReportProgress or calls the callback directly, and the completion
' handler sends the final state. The pause event, last buffer, hash text and resume position are
' shared between the worker and the public getters.
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Timers
Imports RENLAVO.Utilities.Extensions

Friend NotInheritable Class FileHashJob


#Region " -----[ Delegate Methods ]------------------------------------------------------ "
    Public Delegate Sub StatusCallback(args As JobReport)
#End Region

#Region " -----[ Constants ]------------------------------------------------------------ "

    ''' <summary>
    ''' Block size for each read. A range is split into whole blocks plus one shorter remainder
    ''' read.
    ''' </summary>
    Private Const BufferSize As Integer = 65536

#End Region

#Region " -----[ Delegate Event Declarations ]------------------------------------------- "

    ''' <summary>
    ''' Receives every JobReport, whether it arrives through ReportProgress or directly from Update.
    ''' </summary>
    Private ReadOnly _OnRead As StatusCallback

#End Region

#Region " -----[ Private Read-only Variables ]-------------------------------------------- "

    ''' <summary>
    ''' Starts signalled so the copy runs at once. Pause resets it, which blocks the loop before its
    ''' next block.
    ''' </summary>
    Private ReadOnly _PauseEvent As New ManualResetEvent(True)
    Private ReadOnly _Worker As BackgroundWorker
    ''' <summary>
    ''' Fires every 1000 ms on a thread-pool thread to send Tick reports while a copy runs.
    ''' </summary>
    Private ReadOnly _ProgressTimer As Timers.Timer
#End Region

#Region " -----[ Private variables ]------------------------------------------------------ "

    Private _Stream As Stream

    Private _StreamLength As Long

    Private _BytesToRead As Long
    Private _ResumePosition As Long

    Private _StartPosition As Long
    ''' <summary>
    ''' Set to start + length. For example, start 1000 and length 200000 give 201000.
    ''' </summary>
    Private _StopPosition As Long

    Private _Destination As String

    Private _SizedProgressEventArgs As JobReport

    Private _HashType As HashAlgorithmKind
    Private _Hash As String = String.Empty
    Private _HashFile As String = String.Empty

    ''' <summary>
    ''' Last block read by the worker. GetBufferPreview reads it from the caller's thread, and it is
    ''' Nothing before the first read.
    ''' </summary>
    Private _DataBuffer As Byte()

#End Region

#Region " -----[ Constructor ]---------------------------------------------------------- "

    Public Sub New(onRead As StatusCallback)

        _OnRead = onRead

        _Worker = New BackgroundWorker With {
            .WorkerReportsProgress = True,
            .WorkerSupportsCancellation = True
        }

        _ProgressTimer = New Timers.Timer(1000)

        AddHandler _Worker.DoWork, AddressOf Worker_DoWork
        AddHandler _Worker.ProgressChanged, AddressOf Worker_ProgressChanged
        AddHandler _Worker.RunWorkerCompleted, AddressOf Worker_RunWorkerCompleted

        AddHandler _ProgressTimer.Elapsed, AddressOf ProgressTimer_Elapsed

    End Sub

#End Region

#Region " -----[ Properties ]----------------------------------------------------------- "

    'Source start position
    Public Function GetStartOffset() As Long
        Return _StartPosition
    End Function

    'Current source stop position
    Public Function GetEndOffset() As Long
        Return _StopPosition
    End Function

    'Source position reached when the worker was cancelled
    Public Function GetResumePosition() As Long
        Return _ResumePosition
    End Function

    'Source stream length
    Public Function GetSourceLength() As Long
        Return _StreamLength
    End Function

    'Number of bytes to copy
    Public Function GetCopyLength() As Long
        Return _BytesToRead
    End Function

    'Is worker thread working
    Public Function IsWorking() As Boolean
        Return _Worker.IsBusy
    End Function

    'Selected hash algorithm
    Public Function GetHashType() As HashAlgorithmKind
        Return _HashType
    End Function

    'Calculated hash
    Public Function GetHashValue() As String
        Return _Hash
    End Function

    'Hash file name
    Public Function GetOutputPath() As String
        ' The name is built from _Destination on first request and cached, so later calls return
        ' the same name.
        If String.IsNullOrEmpty(_HashFile) Then
            _HashFile = GetHashFilename()
        End If
        Return _HashFile
    End Function

    'Start of the last data buffer
    Public Function GetBufferPreview() As Byte()
        Return ByteArrayExtension.Truncate(_DataBuffer, 512)
    End Function

#End Region

#Region " -----[ Public Methods ]-------------------------------------------------------- "

    'Copy extent from file source to file destination
    Public Sub Begin(stream As Stream, start As Long, length As Long, destination As String, hashType As HashAlgorithmKind)
        ' A call made while a job runs is ignored, so the fields the worker reads stay unchanged.
        If _Worker.IsBusy Then Return

        _Stream = stream
        ' The stream must support Length and Seek, because both are used before and at the start
        ' of the copy.
        _StreamLength = stream.Length

        _StartPosition = start
        _BytesToRead = length
        _StopPosition = start + length

        _Destination = destination
        _HashType = hashType

        _Worker.RunWorkerAsync()

    End Sub

    'Pause the worker thread
    Public Sub Pause()
        _PauseEvent.Reset()
    End Sub

    'Continue worker thread
    Public Sub [Resume]()
        _PauseEvent.Set()
    End Sub

    'Cancel worker thread
    Public Sub Cancel()

        If Not _Worker.IsBusy Then
            Return
        End If

        If Not _Worker.WorkerSupportsCancellation Then
            Return
        End If

        _Worker.CancelAsync()

        ' Waking a paused worker lets it reach the CancellationPending check. Without this, a
        ' paused job would wait forever on WaitOne(Timeout.Infinite).
        _PauseEvent.Set()

    End Sub

#End Region

#Region " -----[ Private Methods ]------------------------------------------------------- "

    'Run worker completed event
    Private Sub Worker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Dim worker = DirectCast(sender, BackgroundWorker)

        ' Stopping the timer here prevents Tick reports after the final state.
        _ProgressTimer.Stop()

        ' Cancelled is tested first, because reading e.Result on a cancelled run throws. A
        ' cancelled run still reports _StopPosition, and the real stop point is in
        ' GetResumePosition.
        If e.Cancelled Then

            Update(worker, _StopPosition, JobState.Cancel, Nothing)

        ElseIf Not e.Error Is Nothing Then

            Update(worker, _StopPosition, JobState.Failed, e.Error)

        Else
            Dim result As Boolean = DirectCast(e.Result, Boolean)
            ' A False result gives no final report.
            If result Then
                Update(worker, _StopPosition, JobState.Complete, Nothing)
            End If

        End If
    End Sub

    'Report to the worker thread progress
    Private Sub Worker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

        ' Progress calls without a JobReport are ignored.
        If e.UserState Is Nothing Then Return

        Dim args = DirectCast(e.UserState, JobReport)

        _OnRead(args)

    End Sub

    'Report to the worker thread progress
    Private Sub Update(worker As BackgroundWorker, position As Long, type As JobState, exception As Exception)

        Dim args As New JobReport With {
            .Offset = position,
            .State = type,
            .[Error] = exception
        }

        ' While the worker runs and is not cancelling, the report goes through ReportProgress so
        ' the callback runs on the worker's creating context. Otherwise, including timer ticks and
        ' completion, the callback runs on the current thread.
        If _Worker.IsBusy Then
            If Not _Worker.CancellationPending Then
                _Worker.ReportProgress(0, args)
                Return
            End If
        End If

        _OnRead(args)

    End Sub

    'Worker thread writes data to target file
    Private Sub Worker_DoWork(sender As Object, e As DoWorkEventArgs)
        Dim worker = DirectCast(sender, BackgroundWorker)

        ' The cancel flag is set after CopyRange returns, so RunWorkerCompleted sees Cancelled.
        e.Result = CopyRange(worker)

        If worker.CancellationPending Then
            e.Cancel = True
        End If

    End Sub

    'The the Working thread
    Private Function CopyRange(worker As BackgroundWorker) As Boolean

        Update(worker, 0, JobState.Begin, Nothing)

        ' For length 200000, copies is 3 (196608 bytes) and rest is 3392.
        Dim copies As Long = _BytesToRead \ BufferSize
        ' rest is always below BufferSize, so it fits an Integer.
        Dim rest As Integer = CInt(_BytesToRead Mod BufferSize)

        _ProgressTimer.Start()

        ' The reader is not disposed, so the caller's stream stays open after the copy.
        Dim sourceReader As New BinaryReader(_Stream)

        'Seek source to rigth position
        sourceReader.BaseStream.Seek(_StartPosition, SeekOrigin.Begin)

        ' FileMode.Create overwrites an existing destination file. The hash engine, Nothing when no
        ' algorithm is chosen, is disposed with it.
        Using destinationStream As New FileStream(_Destination, FileMode.Create, FileAccess.Write, FileShare.Write),
              hashEngine As HashAlgorithm = GetHashEngine(_HashType)

            ' Pause and cancel are checked only between blocks. An early Return still disposes the
            ' file and the engine, leaving a partly written file.
            For i As Long = 0L To copies - 1

                _PauseEvent.WaitOne(Timeout.Infinite)

                If worker.CancellationPending Then

                    ' This is the source position after the last full block. For start 1000 after
                    ' two blocks, it is 132072.
                    _ResumePosition = sourceReader.BaseStream.Position

                    Return False
                End If

                'Dont use CopyTo method is slow using Blocks is fered
                _DataBuffer = sourceReader.ReadBytes(BufferSize)

                'Update Hash
                hashEngine?.TransformBlock(_DataBuffer, 0, _DataBuffer.Length, _DataBuffer, 0)

                ' The returned length is written, which can be shorter than BufferSize if the
                ' stream ends early.
                destinationStream.Write(_DataBuffer, 0, _DataBuffer.Length)

                ' The absolute source position is reported after each block.
                Update(worker, sourceReader.BaseStream.Position, JobState.Delete, Nothing)

            Next

            ' The remainder can be zero bytes. TransformFinalBlock still finalizes the hash in
            ' that case.
            _DataBuffer = sourceReader.ReadBytes(rest)

            'Update Hash
            If Not hashEngine Is Nothing Then
                hashEngine.TransformFinalBlock(_DataBuffer, 0, _DataBuffer.Length)
                ' The hash covers exactly the bytes written to the file.
                _Hash = RENLAVO.Utilities.BitConverter.ToString(hashEngine.Hash).ToLower()

            End If

            destinationStream.Write(_DataBuffer, 0, _DataBuffer.Length)

            ' Flushing before Using disposes the stream ensures all buffered data reaches the
            ' file.
            destinationStream.Flush()

        End Using

        ' Reached only when every block was read without a cancellation request.
        Return True

    End Function

    'Get hash engine
    Private Function GetHashEngine(hashType As HashAlgorithmKind) As HashAlgorithm

        ' None and any unlisted kind return Nothing, which turns off hashing through the ?. call
        ' and the Nothing check.
        Select Case hashType
            Case HashAlgorithmKind.None
                Return Nothing
            Case HashAlgorithmKind.MD5
                Return MD5.Create()
            Case HashAlgorithmKind.SHA1
                Return SHA1.Create()
            Case HashAlgorithmKind.SHA256
                Return SHA256.Create()
            Case HashAlgorithmKind.SHA512
                Return SHA512.Create()
        End Select

        Return Nothing

    End Function

    Private Function GetHashFilename() As String

        ' For example, "out\dump.bin" becomes "out\dump.bin.txt".
        Dim directory As String = Path.GetDirectoryName(_Destination)

        Return Path.Combine(directory, Path.GetFileName(_Destination) & ".txt")

    End Function

    'Timer event that reports the elapsed time
    Private Sub ProgressTimer_Elapsed(sender As Object, e As ElapsedEventArgs)

        ' Ticks carry offset 0 and go through Update, so they are marshalled while the worker
        ' runs.
        Update(Nothing, 0L, JobState.Tick, Nothing)

    End Sub

#End Region

End Class
