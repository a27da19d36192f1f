Imports System.IO
Imports System.IO.Compression

Namespace Global.DD.Sources.Streams.Zip

    ''' <summary>
    ''' Reads the image held in a zip archive, its largest file, as a seekable stream. A seek back
    ''' opens the file again, and any seek reads forward to the new position.
    ''' </summary>
    Friend NotInheritable Class ZipStream
        Inherits ImageStream

        Private ReadOnly _archive As ZipArchive
        Private ReadOnly _entry As ZipArchiveEntry
        ''' <summary>
        ''' Nothing before the first read; _dataPosition counts the decompressed bytes read from
        ''' _data, which is the entry offset where the next Read starts.
        ''' </summary>
        Private _data As Stream
        Private _dataPosition As Long

        Public Sub New(path As String)
            Dim file As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
            Try
                _archive = New ZipArchive(file, ZipArchiveMode.Read)
            Catch
                file.Dispose()
                Throw
            End Try

            ' The largest uncompressed Length wins; among equals the first in archive order wins,
            ' as OrderByDescending is stable; an archive with no entries gives Nothing.
            _entry = _archive.Entries.OrderByDescending(Function(entry) entry.Length).FirstOrDefault()
            If _entry Is Nothing Then
                _archive.Dispose()
                Throw New InvalidImageException(path)
            End If
            ImageLength = _entry.Length
        End Sub

        Protected Overrides Function ReadAt(position As Long, buffer As Byte(), offset As Integer, count As Integer) As Integer
            ' An entry stream reads only forward, so a position before the current offset reopens
            ' the entry at 0.
            If _data Is Nothing OrElse position < _dataPosition Then
                _data?.Dispose()
                _data = _entry.Open()
                _dataPosition = 0
            End If

            If _dataPosition < position Then
                ' Bytes up to position are read and dropped, at most 65536 per read: going from 0
                ' to 100000 takes at least two reads, such as 65536 then 34464.
                Dim skipped(65535) As Byte
                Do While _dataPosition < position
                    Dim read As Integer = _data.Read(skipped, 0, CInt(Math.Min(skipped.Length, position - _dataPosition)))
                    ' The entry ends before position, so 0 reports the end of the data.
                    If read = 0 Then Return 0
                    _dataPosition += read
                Loop
            End If

            ' A Read may return fewer than count bytes; the offset advances by what came.
            Dim done As Integer = _data.Read(buffer, offset, count)
            _dataPosition += done
            Return done
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _data?.Dispose()
                _archive.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
