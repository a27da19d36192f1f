' Stand-in for WMI (System.Management on Windows), for the two classes the program asks for:
' Win32_DiskDrive and Win32_LogicalDiskToPartition, answered from the stand-in disks.
Imports System.Collections
Imports DriveHost

Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly _queryString As String

        Public Sub New(queryString As String)
            _queryString = queryString
        End Sub

        ''' <summary>
        ''' Runs a "SELECT ... FROM class" query; every property of the class is returned.
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            Dim words As String() = _queryString.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim className As String = words(Array.FindIndex(words, Function(w) w.Equals("FROM", StringComparison.OrdinalIgnoreCase)) + 1)
            Dim isDiskDrive As Boolean = className.Equals("Win32_DiskDrive", StringComparison.OrdinalIgnoreCase)
            If Not isDiskDrive AndAlso Not className.Equals("Win32_LogicalDiskToPartition", StringComparison.OrdinalIgnoreCase) Then
                ' WMI does not throw NotSupportedException for other classes: it answers them, or
                ' fails with ManagementException.
                Throw New NotSupportedException(className)
            End If
            Dim files As String() = StandInDisks.GetFiles()
            Dim result As New List(Of ManagementBaseObject)
            Dim host As String = "\\" & Environment.MachineName & "\root\cimv2:"
            For i As Integer = 0 To files.Length - 1
                Dim sectors As Long = StandInDisks.GetSectors(files(i))
                Dim properties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                If isDiskDrive Then
                    properties.Add("Index", CUInt(i))
                    properties.Add("Caption", IO.Path.GetFileName(files(i)))
                    properties.Add("InterfaceType", "SCSI")
                    properties.Add("MediaType", "Fixed hard disk media")
                    properties.Add("DeviceID", StandInDisks.GetDeviceID(i))
                    properties.Add("TotalSectors", CULng(sectors))
                ElseIf sectors > 0 Then
                    properties.Add("Antecedent", String.Format("{0}Win32_DiskPartition.DeviceID=""Disk #{1}, Partition #0""", host, i))
                    properties.Add("Dependent", String.Format("{0}Win32_LogicalDisk.DeviceID=""{1}""", host, files(i)))
                Else
                    Continue For
                End If
                result.Add(New ManagementBaseObject(properties))
            Next
            Return New ManagementObjectCollection(result)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable(Of ManagementBaseObject), IDisposable

        Private ReadOnly _items As List(Of ManagementBaseObject)

        Friend Sub New(items As List(Of ManagementBaseObject))
            _items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ManagementBaseObject) Implements IEnumerable(Of ManagementBaseObject).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetObjectEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class ManagementBaseObject

        ''' <summary>
        ''' The properties by name, in any casing.
        ''' </summary>
        Private ReadOnly _properties As Dictionary(Of String, Object)

        Friend Sub New(properties As Dictionary(Of String, Object))
            _properties = properties
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                ' An unknown name throws KeyNotFoundException here, whereas WMI throws
                ' ManagementException.
                Return _properties(propertyName)
            End Get
        End Property

    End Class

End Namespace
