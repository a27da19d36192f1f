Imports System.Management
Imports System.Text.RegularExpressions

Namespace Global.DD.Sources.Devices

    ''' <summary>
    ''' The disk drives and the volumes on their partitions, as WMI reports them.
    ''' </summary>
    Friend NotInheritable Class Win32Devices

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Lists the disk drives (WMI's Win32_DiskDrive).
        ''' </summary>
        Public Shared Function GetDiskDrives() As List(Of Win32DiskDrive)
            Dim drives As New List(Of Win32DiskDrive)
            Using searcher As New ManagementObjectSearcher("SELECT Index, Caption, InterfaceType, MediaType, DeviceID, TotalSectors FROM Win32_DiskDrive")
                For Each drive As ManagementBaseObject In searcher.Get()
                    ' WMI leaves TotalSectors null for a drive without media, such as an empty card
                    ' reader; it then reads as 0.
                    drives.Add(New Win32DiskDrive With {
                        .Index = CUInt(drive("Index")),
                        .Caption = CStr(drive("Caption")),
                        .InterfaceType = CStr(drive("InterfaceType")),
                        .MediaType = CStr(drive("MediaType")),
                        .DeviceID = CStr(drive("DeviceID")),
                        .TotalSectors = CULng(drive("TotalSectors"))})
                Next
            End Using
            Return drives
        End Function

        ''' <summary>
        ''' Lists the volumes with the disk that holds each (WMI's Win32_LogicalDiskToPartition).
        ''' </summary>
        Public Shared Function GetLogicalDiskToPartition() As List(Of Win32LogicalDiskToPartition)
            Dim links As New List(Of Win32LogicalDiskToPartition)
            Using searcher As New ManagementObjectSearcher("SELECT Antecedent, Dependent FROM Win32_LogicalDiskToPartition")
                For Each link As ManagementBaseObject In searcher.Get()
                    ' Both are object paths, e.g. ...:Win32_DiskPartition.DeviceID="Disk #0, Partition #1"
                    ' and ...:Win32_LogicalDisk.DeviceID="C:".
                    links.Add(New Win32LogicalDiskToPartition With {
                        .LogicalDisk = GetKey(CStr(link("Dependent"))),
                        .DiskID = CInt(Regex.Match(GetKey(CStr(link("Antecedent"))), "Disk #(\d+)").Groups(1).Value)})
                Next
            End Using
            Return links
        End Function

        ''' <summary>
        ''' The key value of a WMI object path, e.g. C: for ...:Win32_LogicalDisk.DeviceID="C:".
        ''' </summary>
        Private Shared Function GetKey(objectPath As String) As String
            Dim start As Integer = objectPath.IndexOf("=""") + 2
            Return objectPath.Substring(start, objectPath.Length - start - 1)
        End Function

    End Class

    ''' <summary>
    ''' A disk drive as WMI's Win32_DiskDrive reports it.
    ''' </summary>
    Friend NotInheritable Class Win32DiskDrive
        Public Property Index As UInteger
        Public Property Caption As String
        Public Property InterfaceType As String
        Public Property MediaType As String
        ''' <summary>The device path, e.g. \\.\PHYSICALDRIVE0.</summary>
        Public Property DeviceID As String
        Public Property TotalSectors As ULong
    End Class

    ''' <summary>
    ''' A volume and the disk that holds it, as WMI's Win32_LogicalDiskToPartition links them.
    ''' </summary>
    Friend NotInheritable Class Win32LogicalDiskToPartition
        ''' <summary>The logical disk name, e.g. C:.</summary>
        Public Property LogicalDisk As String
        ''' <summary>The Index of the disk drive.</summary>
        Public Property DiskID As Integer
    End Class

End Namespace
