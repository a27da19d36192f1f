' DriveEntry holds a read-only snapshot of either a physical disk or a logical volume, exposed
' through IDeviceInfo. The disk constructor numbers the entry by the disk index plus one and gives
' it parent 0. The volume constructor takes a caller-supplied ID and sets the parent to the
' partition's disk ID plus one, so a volume points at its disk's entry. Each constructor catches
' any failure and marks the entry not ready instead of throwing. Only Bytes can change after
' construction, and Size is computed from it on each read.
Imports RENLAVO.Utilities.Extensions
Imports DD.Sources.Devices

#Region "DriveEntry"

''' <summary>
''' Device Information object.
''' </summary>
Friend NotInheritable Class DriveEntry

    Implements IDeviceInfo

#Region " Private Members "

    ''' <summary>
    ''' The only mutable field, because the Bytes setter writes to it.
    ''' </summary>
    Private _bytes As Long
    Private ReadOnly _id As Integer
    Private ReadOnly _parentID As Integer
    Private ReadOnly _drive As String
    Private ReadOnly _identity As String
    Private ReadOnly _type As String
    Private ReadOnly _format As String
    Private ReadOnly _deviceID As String
    ''' <summary>
    ''' Only the disk constructor sets this, so volume entries leave it as Nothing.
    ''' </summary>
    Private ReadOnly _deviceSortBy As String
    Private ReadOnly _deviceType As DeviceKind
    Private ReadOnly _isReady As Boolean

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Builds the device information of a physical disk.
    ''' </summary>
    Public Sub New(ByVal disk As Win32DiskDrive)
        Try
            _isReady = True
            ' Index 0 becomes ID 1. This matches the volume constructor's DiskID + 1 parent link
            ' and keeps 0 free as the parent value of disks.
            _id = CInt(disk.Index) + 1
            _parentID = 0
            _drive = disk.Index.ToString
            _identity = disk.Caption
            _type = disk.InterfaceType
            _format = GetMediaType(disk.MediaType)
            _deviceID = disk.DeviceID
            ' This assumes 512-byte sectors, so 1,000,000 sectors gives 512,000,000 bytes. The
            ' multiply is done in Decimal and then converted to Long.
            _bytes = CLng(CDec(disk.TotalSectors) * 512)
            _deviceSortBy = disk.Index.ToString
            _deviceType = GetBusType(disk.InterfaceType)
        Catch
            ' Fields assigned before the failing step keep their values, and the rest stay at
            ' their defaults.
            _isReady = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the device information of a logical drive on a disk partition.
    ''' </summary>
    Public Sub New(ByVal ID As Integer, ByVal volume As LogicalDriveInfo, ByVal partition As Win32LogicalDiskToPartition)
        Try
            _isReady = True
            _id = ID
            _parentID = partition.DiskID + 1
            ' Drive is the first element of the partition's LogicalDisk, converted to text.
            _drive = CStr(partition.LogicalDisk(0))
            _identity = volume.DriveInfo.VolumeLabel
            _type = GetDriveType(volume.DriveInfo.DriveType)
            _format = volume.DriveInfo.DriveFormat
            _deviceID = volume.DeviceID
            ' TotalSize queries the drive when read, so a drive that is not ready throws here and
            ' the entry ends up not ready.
            _bytes = volume.DriveInfo.TotalSize
            _deviceType = DeviceKind.Volume
        Catch
            _isReady = False
        End Try
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property ID As Integer Implements IDeviceInfo.ID
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property ParentID As Integer Implements IDeviceInfo.ParentID
        Get
            Return _parentID
        End Get
    End Property

    Public ReadOnly Property Drive As String Implements IDeviceInfo.Drive
        Get
            Return _drive
        End Get
    End Property

    Public ReadOnly Property Identity As String Implements IDeviceInfo.Identity
        Get
            Return _identity
        End Get
    End Property

    Public ReadOnly Property Type As String Implements IDeviceInfo.Type
        Get
            Return _type
        End Get
    End Property

    Public ReadOnly Property Format As String Implements IDeviceInfo.Format
        Get
            Return _format
        End Get
    End Property

    Public Property Bytes As Long Implements IDeviceInfo.Bytes
        Get
            Return _bytes
        End Get
        Set(ByVal Value As Long)
            _bytes = Value
        End Set
    End Property

    Public ReadOnly Property Size As String Implements IDeviceInfo.Size
        Get
            ' Formats _bytes with ToFormattedString(4) on every read, so it reflects any value
            ' later set through Bytes.
            Return _bytes.ToFormattedString(4)
        End Get
    End Property

    Public ReadOnly Property DeviceID As String Implements IDeviceInfo.DeviceID
        Get
            Return _deviceID
        End Get
    End Property

    Public ReadOnly Property DeviceSortBy As String Implements IDeviceInfo.DeviceSortBy
        Get
            Return _deviceSortBy
        End Get
    End Property

    Public ReadOnly Property DeviceType As DeviceKind Implements IDeviceInfo.DeviceType
        Get
            Return _deviceType
        End Get
    End Property

    Public ReadOnly Property IsReady As Boolean Implements IDeviceInfo.IsReady
        Get
            Return _isReady
        End Get
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns the drive type name.
    ''' </summary>
    ''' <param name="mType"></param>
    ''' <returns></returns>
    Private Function GetDriveType(ByVal mType As IO.DriveType) As String
        Select Case mType
            Case IO.DriveType.Unknown : Return "Unknown"
            Case IO.DriveType.NoRootDirectory : Return "No Root Directory"
            Case IO.DriveType.Removable : Return "Removable"
            Case IO.DriveType.Fixed : Return "Fixed"
            Case IO.DriveType.Network : Return "Network"
            Case IO.DriveType.CDRom : Return "CDROM"
            Case IO.DriveType.Ram : Return "Virtual (RAM)"
            ' Covers values outside the named DriveType members.
            Case Else : Return "Unknown"
        End Select
    End Function

    ''' <summary>
    ''' Returns a text describing the device.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function ToString() As String
        ' For example, ID 2, ParentID 1, drive "C" and label "System" give "[2:1] <C>,<System>".
        Return String.Format("[{0}:{1}] <{2}>,<{3}>", ID, ParentID, _drive, Identity)
    End Function

    ''' <summary>
    ''' Returns the media type.
    ''' </summary>
    ''' <param name="mType"></param>
    ''' <returns></returns>
    Private Function GetMediaType(ByVal mType As String) As String
        ' The prefix tests are case-sensitive and checked in order, so "Fixed hard disk media"
        ' yields "Fixed". Null, blank and unmatched text all yield "Unknown".
        If String.IsNullOrWhiteSpace(mType) Then
            Return "Unknown"
        ElseIf mType.StartsWith("Fixed") Then
            Return "Fixed"
        ElseIf mType.StartsWith("Removable") Then
            Return "Removable"
        ElseIf mType.StartsWith("Floppy") Then
            Return "Floppy"
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Returns the device kind based on the bus type received.
    ''' </summary>
    ''' <param name="busType"></param>
    ''' <returns></returns>
    Private Function GetBusType(ByVal busType As String) As DeviceKind

        ' A null busType throws here, and the disk constructor's Catch then marks the entry not
        ' ready.
        Select Case busType.ToUpperInvariant()
            Case "SCSI" : Return DeviceKind.Disk
            ' SCSI and USB both map to Disk, and IDE maps to IdeDisk. Any other bus returns
            ' Nothing, which is DeviceKind's zero value.
            Case "USB" : Return DeviceKind.Disk
            Case "IDE" : Return DeviceKind.IdeDisk
            Case Else : Return Nothing
        End Select

    End Function

#End Region

End Class

#End Region
