Imports System.Threading
Imports System.Windows.Forms
Imports DataDump.Devices
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports RENLAVO.Utilities.Configuration
Imports RENLAVO.Utilities.Patterns

''' <summary>
''' The start: the program run as the README starts it, its main window in the no-source state,
''' the menu items reaching their handlers, the hex view's context menu, and the settings kept
''' from one run to the next.
''' </summary>
Public Class StartTests

#Region "Helpers"
    ''' <summary>Clicks item and returns the type and title of the window its handler opens, closing it again.</summary>
    Private Shared Function Opens(form As MainForm, item As BarItem) As String
        Dim opened As String = Nothing
        ' The main window's own handlers may show their window modally and so keep Click from
        ' returning. This timer polls every 50 ms, and its Tick still runs inside that window's
        ' message loop, so it can record the window and close it.
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' The last visible open form other than the main window is
                                   ' taken as the one the click opened.
                                   Dim other As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f IsNot form AndAlso f.Visible)
                                   If other IsNot Nothing Then
                                       timer.Stop()
                                       opened = other.GetType().Name & ": " & other.Text
                                       other.Close()
                                   End If
                               End Sub
        timer.Start()
        Click(item)
        ' The lambda writes this captured local, so pumping messages until it is set waits for the
        ' timer to find and close the window.
        PumpUntil(Function() opened IsNot Nothing)
        Return opened
    End Function
#End Region

    <Fact>
    Public Sub StartCommandOpensTheProgramAndLogsItsStart()
        Dim exe As String = GetType(MainForm).Assembly.Location
        ' The folder is AppData, then the company folder from XmlConfig, then the executable's
        ' name joined to its major version. For X.exe at version 3.1 the last part is X-3.
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), New XmlConfig().CompanyFolder,
                                            Path.GetFileNameWithoutExtension(exe) & "-" & GetType(MainForm).Assembly.GetName().Version.Major)
        Dim log As String = Path.Combine(folder, "DataDumpDevices.log")
        ' The log's current length is recorded (0 if it does not exist yet), so only entries
        ' written by this run are read later.
        Dim before As Long = If(IO.File.Exists(log), New FileInfo(log).Length, 0L)

        ' The executable runs under mono. Its path is quoted so that a folder with spaces stays
        ' one argument.
        Dim start As New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(exe)}
        Using program As Process = Process.Start(start)
            Try
                Dim watch As Stopwatch = Stopwatch.StartNew()
                ' AndAlso binds tighter than OrElse. The wait ends when the log exists and has
                ' grown, when the program exits, or after 60 seconds.
                Do Until IO.File.Exists(log) AndAlso New FileInfo(log).Length > before OrElse program.HasExited OrElse watch.Elapsed.TotalSeconds > 60
                    Thread.Sleep(100)
                Loop
                ' The startup message is logged, and the program keeps running with its window open.
                Thread.Sleep(1500)
                ' A process still alive 1.5 s after logging shows that startup did not end in an
                ' exit or a crash.
                Assert.False(program.HasExited)
            Finally
                ' Killing the process in Finally keeps a failed assertion from leaving the program
                ' running.
                If Not program.HasExited Then program.Kill()
            End Try
        End Using

        ' FileShare.ReadWrite lets the log open even while another handle to it is still held.
        Using reader As New StreamReader(New FileStream(log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            ' Reading starts at the old length, so older runs' entries cannot satisfy the checks.
            reader.BaseStream.Position = before
            Dim entry As String = reader.ReadToEnd()
            Assert.Contains("[INF]", entry)
            Assert.Contains(Environment.MachineName, entry)
        End Using
    End Sub

    <Fact>
    Public Sub MainWindowOpensWithNoSource()
        WithForm(Sub(form)
                     Assert.StartsWith(Application.ProductName & " v", form.Text)
                     ' Only the two open items lead anywhere while no source is loaded.
                     Assert.True(form.GetOpenImageItem().Enabled)
                     Assert.True(form.GetOpenDeviceItem().Enabled)
                     Assert.False(form.GetSaveAsItem().Enabled)
                     Assert.False(form.GetStartItem().Enabled)
                     Assert.False(form.GetOutputFileItem().Enabled)
                     Assert.Equal(String.Empty, form.GetSourceEditor().Text)
                     ' The hash chooser offers every algorithm and starts at the saved one.
                     Dim kinds = form.GetHashChooser().Properties.Items.Cast(Of ImageComboBoxItem)().Select(Function(i) i.Value)
                     ' Assert.Equal compares the sequences element by element, so the chooser's
                     ' order must match as well as its contents.
                     Assert.Equal(New Object() {HashAlgorithmKind.None, HashAlgorithmKind.MD5, HashAlgorithmKind.SHA1, HashAlgorithmKind.SHA256, HashAlgorithmKind.SHA512}, kinds)
                     Assert.Equal(SingletonBase(Of AppSettings).Instance.GetHashAlgorithmIndex(), form.GetHashChooser().SelectedIndex)
                 End Sub)
    End Sub

    <Fact>
    Public Sub MenuItemsReachTheirHandlers()
        WithForm(Sub(form)
                     Assert.StartsWith("DeviceDialog", Opens(form, form.GetOpenDeviceItem()))
                     Assert.StartsWith("AboutDialog", Opens(form, form._aboutItem))
                     ' A double click on the About logo copies the debug info, stamped with the build time.
                     Using about As New AboutDialog
                         about.Show()
                         ' OnDoubleClick is protected on Control. Calling it through reflection
                         ' raises the logo's DoubleClick without a real mouse.
                         GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(about.LogoPictureBox, {EventArgs.Empty})
                     End Using
                     ' The text after the "TimeStamp: " marker is parsed as the date. Split yields
                     ' no second element, and this throws, if the marker is missing.
                     Dim stamp As Date = Date.Parse(Clipboard.GetText().Split({"TimeStamp: "}, StringSplitOptions.None)(1))
                     ' A stamp no earlier than five minutes before the assembly's last write (UTC)
                     ' and no later than now ties it to the build.
                     Assert.InRange(stamp, IO.File.GetLastWriteTimeUtc(GetType(MainForm).Assembly.Location).AddMinutes(-5), Date.UtcNow)
                     Assert.StartsWith("UpdateForm", Opens(form, form._checkUpdatesItem))
                     Assert.EndsWith(": Open", Opens(form, form.GetOpenImageItem()))
                     ' The output file is chosen once a source is loaded.
                     form.GetSaveAsItem().Enabled = True
                     Assert.EndsWith(": Save As", Opens(form, form.GetSaveAsItem()))

                     Click(form.GetExitItem())
                     ' The Exit handler must hide the window. Pumping stops once it is no longer
                     ' visible.
                     PumpUntil(Function() Not form.Visible)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ContextMenuCopiesTheShownBytes()
        WithForm(Sub(form)
                     form.GetHexView().ByteProvider = New Be.Windows.Forms.DynamicByteProvider(New Byte() {&H4D, &H5A, 0})
                     Click(form._contextSelectAllItem)
                     Click(form._contextCopyHexItem)
                     ' The hex copy writes each byte as two digits separated by spaces. The text
                     ' copy below shows 0x4D and 0x5A as M and Z and the zero byte as a dot.
                     Assert.Equal("4D 5A 00", Clipboard.GetText())
                     Click(form._contextCopyItem)
                     Assert.Equal("MZ.", Clipboard.GetText())
                 End Sub)
    End Sub

    <Fact>
    Public Sub StartTrackBarShowsTheSectorAtTheStart()
        ' A GUID in the name keeps parallel or repeated runs from sharing the image file.
        Dim image As String = Path.Combine(Path.GetTempPath(), "dd-start-" & Guid.NewGuid().ToString("N") & ".raw")
        ' Each of the 16 sectors is filled with its own number.
        IO.File.WriteAllBytes(image, Enumerable.Range(0, 16 * 512).Select(Function(i) CByte(i \ 512)).ToArray())
        Try
            WithForm(Sub(form)
                         ' With 16 sectors, 5,000,000 lands on sector 8 and 7,500,000 below lands
                         ' on sector 12, a half and three quarters of the image.
                         form.GetStartTrackBar().Value = 5000000
                         Dim shown = form.GetHexView().ByteProvider
                         Assert.Equal(8D, form.GetStartSpin().Value)
                         ' Exactly one 512-byte sector is shown, and both its first and last bytes
                         ' read 8, so the view holds all of sector 8.
                         Assert.Equal(512L, shown.Length)
                         Assert.Equal(8, shown.ReadByte(0))
                         Assert.Equal(8, shown.ReadByte(511))

                         ' Sectors 8 to 12, then the start spinner moved to 14, past the end (its handler
                         ' called as the spinners' dispatch calls it): the end follows it by the length,
                         ' but no further than the 16 sectors.
                         form.GetEndTrackBar().Value = 7500000
                         form.GetStartSpin().Value = 14
                         GetType(MainForm).GetMethod("OnOffsetChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {form.GetStartSpin()})
                         ' The range 8 to 12 has length 4. Start 14 plus 4 gives 18, which is held
                         ' to 16, and the length shrinks to 2.
                         Assert.Equal(16D, form.GetEndSpin().Value)
                         Assert.Equal(2D, form.GetLengthSpin().Value)
                         ' The view now begins at sector 14's bytes.
                         Assert.Equal(14, form.GetHexView().ByteProvider.ReadByte(0))
                     End Sub, image)
        Finally
            IO.File.Delete(image)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsComeBackInTheNextRun()
        Dim settings As AppSettings = SingletonBase(Of AppSettings).Instance
        ' The originals are boxed into an object array and restored in Finally, so later tests see
        ' unchanged settings.
        Dim saved = {settings.GetFolderPath(), settings.GetFilterIndex(), settings.GetHashAlgorithmIndex(), settings.GetPaletteName()}
        Try
            settings.SetFolderPath(Path.GetTempPath())
            settings.SetFilterIndex(3)
            settings.SetHashAlgorithmIndex(CInt(HashAlgorithmKind.SHA512))
            ' The palette is saved as the main window closes.
            UserLookAndFeel.Default.SetSkinStyle("DevExpress Style", "Dark Side")
            Dim separator As LabelSeparatorControl = Nothing
            Dim hexView As BorderedHexBox = Nothing
            WithForm(Sub(form)
                         ' Controls.Find searches child controls too, and Single fails unless
                         ' exactly one control carries this name.
                         separator = DirectCast(form.Controls.Find("_viewSettings", True).Single(), LabelSeparatorControl)
                         hexView = form.GetHexView()
                         form.Close()
                     End Sub)
            ' The closed window's separator and hex view take no more style changes.
            separator.SetAccentColor(Drawing.Color.Red)
            hexView.BackColor = Drawing.Color.Red
            ' Applying the skin again after closing must leave the red colours in place, which
            ' shows the closed controls no longer react to skin changes.
            UserLookAndFeel.Default.SetSkinStyle("DevExpress Style", "Dark Side")
            Assert.Equal(Drawing.Color.Red, separator.GetAccentColor())
            Assert.Equal(Drawing.Color.Red, hexView.BackColor)

            ' A second AppSettings built through a non-public constructor reads the stored values
            ' as a new run would, bypassing the singleton already in memory.
            Dim nextRun As AppSettings = DirectCast(Activator.CreateInstance(GetType(AppSettings), True), AppSettings)
            Assert.Equal(Path.GetTempPath(), nextRun.GetFolderPath())
            Assert.Equal(3, nextRun.GetFilterIndex())
            Assert.Equal(CInt(HashAlgorithmKind.SHA512), nextRun.GetHashAlgorithmIndex())
            Assert.Equal("Dark Side", nextRun.GetPaletteName())
            ' A new main window's hash chooser starts at the stored SHA512.
            WithForm(Sub(form) Assert.Equal(HashAlgorithmKind.SHA512, form.GetHashChooser().EditValue))
        Finally
            settings.SetFolderPath(CStr(saved(0)))
            settings.SetFilterIndex(CInt(saved(1)))
            settings.SetHashAlgorithmIndex(CInt(saved(2)))
            settings.SetPaletteName(CStr(saved(3)))
            ' Setting the skin again keeps the look in line with the restored palette name for the
            ' tests that follow.
            UserLookAndFeel.Default.SetSkinStyle("DevExpress Style", CStr(saved(3)))
        End Try
    End Sub

End Class
