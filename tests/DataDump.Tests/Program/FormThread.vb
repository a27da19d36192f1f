Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports System.Windows.Forms
Imports DataDump.Devices
Imports DevExpress.XtraBars

''' <summary>
''' The one window thread of the test run, on which every test that makes a window, or waits for
''' the reports of a background job, runs its body. Mono's window context hands those reports to
''' the first thread that made a window: this one, which lives as long as the run.
''' </summary>
Friend Module FormThread

    Private ReadOnly _bodies As BlockingCollection(Of Action) = Start()

    Private Function Start() As BlockingCollection(Of Action)
        Dim bodies As New BlockingCollection(Of Action)
        Dim ui As New Thread(Sub()
                                 For Each body As Action In bodies.GetConsumingEnumerable()
                                     body()
                                 Next
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Return bodies
    End Function

    ''' <summary>Runs body on the window thread and waits for it; what it throws is thrown here.</summary>
    Public Sub OnFormThread(body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Using done As New ManualResetEventSlim()
            _bodies.Add(Sub()
                            Try
                                SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                body()
                            Catch ex As Exception
                                failure = ExceptionDispatchInfo.Capture(ex)
                            Finally
                                done.Set()
                            End Try
                        End Sub)
            done.Wait()
        End Using
        failure?.Throw()
    End Sub

    ''' <summary>
    ''' Runs body on the window thread with the main window shown (Shown has run) and, where an image
    ''' is given, that image loaded as the open-file item loads it.
    ''' </summary>
    Public Sub WithForm(body As Action(Of MainForm), Optional image As String = Nothing)
        OnFormThread(Sub()
                         Using form As New MainForm()
                             form.Show()
                             PumpUntil(Function() form.Text = VersionText.GetTitle())
                             If image IsNot Nothing Then
                                 GetType(MainForm).GetMethod("OpenImageFile", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {image})
                                 PumpUntil(Function() form.GetSaveAsItem().Enabled)
                             End If
                             body(form)
                         End Using
                     End Sub)
    End Sub

    ''' <summary>Runs the window thread's messages, the jobs' reports among them, until done holds.</summary>
    Public Sub PumpUntil(done As Func(Of Boolean), Optional milliseconds As Integer = 30000)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until done()
            Assert.True(watch.ElapsedMilliseconds < milliseconds, "timed out")
            Application.DoEvents()
            Thread.Sleep(2)
        Loop
    End Sub

    ''' <summary>Clicks the menu entry that shows item; a disabled entry does nothing.</summary>
    Public Sub Click(item As BarItem)
        Dim links = GetType(BarItem).GetProperty("Links", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(item)
        DirectCast(links, List(Of ToolStripItem)).First().PerformClick()
    End Sub

End Module
