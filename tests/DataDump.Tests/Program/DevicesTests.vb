Imports System.ComponentModel
Imports DataDump.Devices
Imports DD.Sources.Devices

''' <summary>
''' Opening a drive: the device dialog lists the disks and volumes the drive host reports (here the
''' stand-in disk files of a temporary folder, named by DRIVEHOST_DISKS) and DiskStream reads them.
''' </summary>
Public Class DevicesTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(_folder)
        Environment.SetEnvironmentVariable("DRIVEHOST_DISKS", _folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("DRIVEHOST_DISKS", Nothing)
        Directory.Delete(_folder, True)
    End Sub

    Private Function AddDisk(name As String, length As Integer) As Byte()
        Dim data(length - 1) As Byte
        Call New Random(length).NextBytes(data)
        File.WriteAllBytes(Path.Combine(_folder, name), data)
        Return data
    End Function

    <Fact>
    Public Sub DeviceDialog_ListsDisksWithSectorsAndTheirVolumes()
        AddDisk("a.img", 100)
        AddDisk("b.img", 2048)

        OnFormThread(Sub()
                         Using dialog As New DeviceDialog
                             dialog.Show()
                             Dim entries = CType(dialog.DeviceTree.DataSource, IEnumerable(Of IDeviceInfo)).ToList()
                             ' a.img holds no whole sector, so it is left out with its volume.
                             Assert.Equal(2, entries.Count)
                             Assert.Equal({"\\.\PHYSICALDRIVE1", "\\.\" & Path.Combine(_folder, "b.img")}, entries.Select(Function(e) e.DeviceID))
                             Assert.Equal(New DeviceKind() {DeviceKind.Disk, DeviceKind.Volume}, entries.Select(Function(e) e.DeviceType).ToArray())
                             Assert.Equal(2048L, entries(0).Bytes)
                             Assert.Equal(entries(0).ID, entries(1).ParentID)
                             ' The disk's row shows its number, its name and its size in KB with four decimals.
                             Dim row = DirectCast(dialog.DeviceTree.Controls(0), Windows.Forms.ListView).Items(0).SubItems
                             Assert.Equal({"1", "b.img", "2.0000 "}, {row(0).Text.Trim(), row(1).Text, row(2).Text})
                         End Using
                     End Sub)
    End Sub

    <Fact>
    Public Sub DiskStream_ReadsTheDiskBytesAcrossBlocks()
        Dim data = AddDisk("a.img", 3 * 4096 + 512)

        Using disk As New DiskStream("\\.\PHYSICALDRIVE0")
            Assert.Equal(CLng(data.Length), disk.Length)
            Assert.False(disk.CanWrite)
            Dim reader As New BinaryReader(disk)
            disk.Seek(4000, SeekOrigin.Begin)
            Assert.Equal(data.Skip(4000).Take(5000), reader.ReadBytes(5000))
            Assert.Equal(9000L, disk.Position)
            disk.Seek(-100, SeekOrigin.End)
            Assert.Equal(data.Skip(data.Length - 100), reader.ReadBytes(5000))
            Assert.Equal(0, disk.Read(New Byte(9) {}, 0, 10))
        End Using
    End Sub

    <Fact>
    Public Sub DiskStream_FailsOnAMissingDrive()
        AddDisk("a.img", 512)
        Assert.Throws(Of Win32Exception)(Function() New DiskStream("\\.\PHYSICALDRIVE1"))
    End Sub

End Class
