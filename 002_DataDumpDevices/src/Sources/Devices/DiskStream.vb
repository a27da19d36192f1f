Imports System.IO
Imports Microsoft.Win32.SafeHandles

Namespace Global.DD.Sources.Devices

    ''' <summary>
    ''' A drive as a read-only, seekable stream as long as the drive reports. A raw drive is read
    ''' only in whole sectors from a sector boundary, so each read takes the aligned blocks around
    ''' the asked bytes and hands on those bytes.
    ''' </summary>
    Friend NotInheritable Class DiskStream
        Inherits Streams.ImageStream

        ''' <summary>
        ''' A multiple of both 512- and 4096-byte sectors.
        ''' </summary>
        Private Const BlockSize As Integer = 4096

        Private ReadOnly _handle As SafeFileHandle
        Private ReadOnly _stream As FileStream

        Public Sub New(deviceID As String)
            _handle = PhysicalDriveInfo.Open(deviceID)
            ImageLength = PhysicalDriveInfo.GetLength(_handle)
            ' Reads are never smaller than the buffer, so FileStream reads the drive directly.
            _stream = New FileStream(_handle, FileAccess.Read, 1)
        End Sub

        Protected Overrides Function ReadAt(position As Long, buffer As Byte(), offset As Integer, count As Integer) As Integer
            ' E.g. position 5000 and count 100 read the block at 4096 and hand on its bytes from 904.
            Dim start As Long = position - position Mod BlockSize
            Dim skip As Integer = CInt(position - start)
            Dim size As Integer = CInt(Math.Min(((skip + count + BlockSize - 1) \ BlockSize) * BlockSize, ImageLength - start))
            Dim block(size - 1) As Byte
            _stream.Position = start
            Dim done As Integer = 0
            Do While done < size
                Dim got As Integer = _stream.Read(block, done, size - done)
                If got = 0 Then Exit Do
                done += got
            Loop
            count = Math.Max(0, Math.Min(count, done - skip))
            Array.Copy(block, skip, buffer, offset, count)
            Return count
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _stream.Dispose()
                _handle.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
