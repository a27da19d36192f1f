Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports DataDump.Devices

''' <summary>
''' The main job, driven through the main window: a raw image loaded as the open-file item loads
''' it, a range, a hash algorithm and an output file chosen, the copy started from the start item.
''' The copy, its hash and the report beside it are checked, then the paths that refuse, pause or
''' cancel a job.
''' </summary>
Public Class DumpTests
    Implements IDisposable

    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "dd-dump-" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>The finished file goes to explorer.exe: the stand-in in stubs/bin answers it.</summary>
    Shared Sub New()
        Dim stubs As String = Path.GetFullPath(Path.Combine(SourceFolder(), "..", "..", "..", "stubs", "bin"))
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(_folder, True)
        Catch ex As IOException
        End Try
    End Sub

#Region "Helpers"
    Private Shared Function SourceFolder(<CallerFilePath> Optional file As String = "") As String
        Return Path.GetDirectoryName(file)
    End Function

    Private Function Image(name As String, data As Byte()) As String
        Dim file As String = Path.Combine(_folder, name)
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    Private Shared Function Member(name As String) As MemberInfo
        Return GetType(MainForm).GetMember(name, BindingFlags.NonPublic Or BindingFlags.Instance).Single()
    End Function

    Private Shared Function Job(form As MainForm) As FileHashJob
        Return DirectCast(DirectCast(Member("_hashJob"), FieldInfo).GetValue(form), FileHashJob)
    End Function

    ''' <summary>Calls a private step of the form, as the dialog handlers call it.</summary>
    Private Shared Sub [Call](form As MainForm, name As String, ParamArray args As Object())
        DirectCast(Member(name), MethodInfo).Invoke(form, args)
    End Sub

    ''' <summary>Answers the next question box with answer once it is open.</summary>
    Private Shared Sub Answer(owner As Form, answer As DialogResult)
        Dim timer As New Windows.Forms.Timer With {.Interval = 20}
        AddHandler timer.Tick, Sub()
                                   For Each open As Form In Application.OpenForms
                                       If open IsNot owner AndAlso open.Modal Then
                                           timer.Stop()
                                           open.DialogResult = answer
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>Chooses the output file, starts from the start item and waits for the report.</summary>
    Private Function Dump(form As MainForm, name As String) As String
        Dim output As String = Path.Combine(_folder, name)
        [Call](form, "SetFilePath", output)
        Click(form.GetStartItem())
        PumpUntil(Function() IO.File.Exists(output & ".txt"))
        Return output
    End Function
#End Region

    <Fact>
    Public Sub DumpsSelectedSectorsWithHashAndReport()
        Dim data As Byte() = Enumerable.Range(0, 1 << 20).Select(Function(i) CByte((i * 7 + i \ 509) Mod 256)).ToArray()
        Dim source As String = Image("disk.raw", data)
        Dim algorithms As New Dictionary(Of HashAlgorithmKind, HashAlgorithm) From {
            {HashAlgorithmKind.None, Nothing}, {HashAlgorithmKind.MD5, MD5.Create()}, {HashAlgorithmKind.SHA1, SHA1.Create()},
            {HashAlgorithmKind.SHA256, SHA256.Create()}, {HashAlgorithmKind.SHA512, SHA512.Create()}}

        WithForm(Sub(form)
                     ' The whole image is selected once it is loaded.
                     Assert.Equal(2048D, form.GetLengthSpin().Value)
                     For Each pair In algorithms
                         form.GetHashChooser().SelectedIndex = CInt(pair.Key)
                         Dim output As String = Dump(form, "whole-" & pair.Key.ToString() & ".bin")

                         Assert.Equal(data, IO.File.ReadAllBytes(output))
                         Assert.Equal(pair.Key, Job(form).GetHashType())
                         Dim expected As String = If(pair.Value Is Nothing, String.Empty,
                             BitConverter.ToString(pair.Value.ComputeHash(data)).Replace("-", "").ToLowerInvariant())
                         Assert.Equal(expected, Job(form).GetHashValue())
                         Assert.True(New FileInfo(output & ".txt").Length > 0)
                         ' The window is back in its loaded state, ready for the next job.
                         Assert.True(form.GetOpenImageItem().Enabled)
                         Assert.Equal(100, form.GetProgressBar().Position)
                     Next

                     ' Sectors 512 to 1536 (exclusive), set with the two track bars.
                     form.GetStartTrackBar().Value = 2500000
                     form.GetEndTrackBar().Value = 7500000
                     Assert.Equal(1024D, form.GetLengthSpin().Value)
                     form.GetHashChooser().SelectedIndex = CInt(HashAlgorithmKind.SHA256)
                     Dim part As String = Dump(form, "part.bin")
                     Dim slice As Byte() = data.Skip(512 * 512).Take(1024 * 512).ToArray()
                     Assert.Equal(slice, IO.File.ReadAllBytes(part))
                     Assert.Equal(BitConverter.ToString(SHA256.Create().ComputeHash(slice)).Replace("-", "").ToLowerInvariant(), Job(form).GetHashValue())
                 End Sub, source)
    End Sub

    <Fact>
    Public Sub RefusesOutputEqualToSourceAndEmptyRange()
        Dim source As String = Image("disk.raw", New Byte((1 << 20) - 1) {})

        WithForm(Sub(form)
                     ' The output may not be the source, in any letter case: the error goes on the output field.
                     [Call](form, "SetFilePath", source.ToUpperInvariant())
                     Assert.True(form.GetStartItem().Enabled)
                     Click(form.GetStartItem())
                     Assert.Null(Job(form))
                     Assert.Equal(ErrorIconAlignment.MiddleLeft, form.GetErrorProvider().GetIconAlignment(form.GetOutputEditor()))
                     Assert.Equal(1 << 20, New FileInfo(source).Length)

                     ' The end track bar pulled down to the start leaves nothing to copy.
                     Dim output As String = Path.Combine(_folder, "empty.bin")
                     [Call](form, "SetFilePath", output)
                     form.GetEndTrackBar().Value = 0
                     Assert.Equal(0D, form.GetLengthSpin().Value)
                     Assert.False(form.GetStartItem().Enabled)
                     [Call](form, "StartJob")
                     Assert.Null(Job(form))
                     Assert.Equal(ErrorIconAlignment.MiddleLeft, form.GetErrorProvider().GetIconAlignment(form.GetLengthSpin()))
                     Assert.False(IO.File.Exists(output))
                 End Sub, source)
    End Sub

    <Fact>
    Public Sub PausesResumesAndCancels()
        Dim source As String = Path.Combine(_folder, "big.raw")
        Using stream As FileStream = IO.File.Create(source)
            stream.SetLength(16 << 20)
        End Using

        WithForm(Sub(form)
                     ' Paused at once: the job holds until the start item resumes it.
                     form.GetHashChooser().SelectedIndex = CInt(HashAlgorithmKind.SHA512)
                     Dim output As String = Path.Combine(_folder, "paused.bin")
                     [Call](form, "SetFilePath", output)
                     Click(form.GetStartItem())
                     PumpUntil(Function() form.GetPauseItem().Enabled)
                     Click(form.GetPauseItem())
                     Dim watch As Stopwatch = Stopwatch.StartNew()
                     PumpUntil(Function() watch.ElapsedMilliseconds > 200)
                     Dim written As Long = New FileInfo(output).Length
                     PumpUntil(Function() watch.ElapsedMilliseconds > 500)
                     Assert.Equal(written, New FileInfo(output).Length)
                     Assert.True(written < 16L << 20 AndAlso Job(form).IsWorking())
                     Assert.True(form.GetStartItem().Enabled)
                     Click(form.GetStartItem())
                     PumpUntil(Function() IO.File.Exists(output & ".txt"))
                     Assert.Equal(16L << 20, New FileInfo(output).Length)

                     ' Closing while a job runs asks first; No lets the job finish.
                     Answer(form, DialogResult.No)
                     output = Path.Combine(_folder, "closing.bin")
                     [Call](form, "SetFilePath", output)
                     Click(form.GetStartItem())
                     form.Close()
                     Assert.True(form.Visible)
                     PumpUntil(Function() IO.File.Exists(output & ".txt"))
                     Assert.Equal(16L << 20, New FileInfo(output).Length)

                     ' Cancel, confirmed: the copy stops and the report keeps the resume position.
                     Answer(form, DialogResult.Yes)
                     output = Path.Combine(_folder, "cancelled.bin")
                     [Call](form, "SetFilePath", output)
                     Click(form.GetStartItem())
                     PumpUntil(Function() form.GetStopItem().Enabled)
                     Click(form.GetStopItem())
                     PumpUntil(Function() IO.File.Exists(output & ".txt"))
                     Dim position As Long = Job(form).GetResumePosition()
                     Assert.InRange(position, 0L, (16L << 20) - 65536)
                     Assert.Equal(position, New FileInfo(output).Length)
                     Assert.True(New FileInfo(output & ".txt").Length > 0)
                     Assert.True(form.GetOpenImageItem().Enabled)
                 End Sub, source)
    End Sub

End Class
