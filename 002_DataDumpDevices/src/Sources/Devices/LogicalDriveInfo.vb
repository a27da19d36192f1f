Imports System.IO

Namespace Global.DD.Sources.Devices

    ''' <summary>
    ''' A volume by its logical disk name (e.g. C:).
    ''' </summary>
    Friend NotInheritable Class LogicalDriveInfo

        Public Sub New(logicalDisk As String)
            DriveInfo = New DriveInfo(logicalDisk)
            DeviceID = "\\.\" & logicalDisk
        End Sub

        Public ReadOnly Property DriveInfo As DriveInfo

        ''' <summary>
        ''' The device path that opens the volume, e.g. \\.\C:.
        ''' </summary>
        Public ReadOnly Property DeviceID As String

    End Class

End Namespace
