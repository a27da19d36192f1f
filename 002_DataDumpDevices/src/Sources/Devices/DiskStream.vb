Imports System.IO
Imports Microsoft.Win32.SafeHandles

Namespace Global.DD.Sources.Devices

    ''' <summary>
    ''' A drive as a read-only, seekable stream as long as the drive reports. A raw drive is read
    ''' only in whole sectors from a sector boundary, so each read takes the aligned blocks around
    ''' the asked bytes and hands on those bytes.
    ''' </summary>
    Friend NotInheritable Class DiskStream
        Inherits Stream

        ''' <summary>
        ''' A multiple of both 512- and 4096-byte sectors.
        ''' </summary>
        Private Const BlockSize As Integer = 4096

        Private ReadOnly _handle As SafeFileHandle
        Private ReadOnly _stream As FileStream
        Private ReadOnly _length As Long
        Private _position As Long

        Public Sub New(deviceID As String)
            _handle = PhysicalDriveInfo.Open(deviceID)
            _length = PhysicalDriveInfo.GetLength(_handle)
            ' Reads are never smaller than the buffer, so FileStream reads the drive directly.
            _stream = New FileStream(_handle, FileAccess.Read, 1)
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean = True
        Public Overrides ReadOnly Property CanSeek As Boolean = True
        Public Overrides ReadOnly Property CanWrite As Boolean = False

        Public Overrides ReadOnly Property Length As Long
            Get
                Return _length
            End Get
        End Property

        Public Overrides Property Position As Long
            Get
                Return _position
            End Get
            Set(value As Long)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                _position = value
            End Set
        End Property

        Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
            count = CInt(Math.Min(count, Math.Max(0L, _length - _position)))
            If count = 0 Then Return 0
            ' E.g. position 5000 and count 100 read the block at 4096 and hand on its bytes from 904.
            Dim start As Long = _position - _position Mod BlockSize
            Dim skip As Integer = CInt(_position - start)
            Dim size As Integer = CInt(Math.Min(((skip + count + BlockSize - 1) \ BlockSize) * BlockSize, _length - start))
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
            _position += count
            Return count
        End Function

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Select Case origin
                Case SeekOrigin.Current : offset += _position
                Case SeekOrigin.End : offset += _length
            End Select
            Position = offset
            Return _position
        End Function

        Public Overrides Sub Flush()
        End Sub

        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _stream.Dispose()
                _handle.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
