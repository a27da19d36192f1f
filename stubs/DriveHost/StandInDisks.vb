' Stand-in for the drives of a Windows host: each file of one folder is a disk. The folder is the
' setting DRIVEHOST_DISKS (an environment variable), by default stubs/DriveHost/disks. The files
' are taken in name order, the first being \\.\PHYSICALDRIVE0; a disk has as many 512-byte sectors
' as its file holds whole, and a disk with sectors carries one volume that spans it, named by the
' file's path (so DriveInfo here reports the mount that holds the file).
Imports System.IO
Imports System.Reflection

Namespace DriveHost

    Friend Module StandInDisks

        Friend Const SectorSize As Integer = 512

        Private Const PhysicalDrive As String = "\\.\PHYSICALDRIVE"

        ''' <summary>
        ''' The stand-in disk files, in name order.
        ''' </summary>
        Friend Function GetFiles() As String()
            Dim folder As String = Environment.GetEnvironmentVariable("DRIVEHOST_DISKS")
            If String.IsNullOrEmpty(folder) Then
                folder = GetType(StandInDisks).Assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)().
                    First(Function(a) a.Key = "DisksFolder").Value
            End If
            Dim files As String() = Directory.GetFiles(folder)
            Array.Sort(files, StringComparer.Ordinal)
            Return files
        End Function

        Friend Function GetDeviceID(index As Integer) As String
            Return PhysicalDrive & index.ToString()
        End Function

        Friend Function GetSectors(file As String) As Long
            Return New FileInfo(file).Length \ SectorSize
        End Function

        ''' <summary>
        ''' The file behind a device path: \\.\PHYSICALDRIVEn for a disk, \\.\ and the logical disk
        ''' name for a volume; Nothing when there is none.
        ''' </summary>
        Friend Function GetFile(devicePath As String) As String
            Dim files As String() = GetFiles()
            For i As Integer = 0 To files.Length - 1
                If String.Equals(devicePath, GetDeviceID(i), StringComparison.OrdinalIgnoreCase) OrElse
                   (GetSectors(files(i)) > 0 AndAlso devicePath = "\\.\" & files(i)) Then
                    Return files(i)
                End If
            Next
            Return Nothing
        End Function

    End Module

End Namespace
