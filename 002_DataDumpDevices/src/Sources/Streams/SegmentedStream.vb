Imports System.IO

Namespace Global.DD.Sources.Streams

    ''' <summary>
    ''' Reads a raw image split in numbered files as one stream.
    ''' </summary>
    Friend NotInheritable Class SegmentedStream
        Inherits ImageStream

        Private ReadOnly _segments As New List(Of FileStream)
        Private ReadOnly _starts As New List(Of Long)

        ''' <summary>
        ''' Opens path and each file after it whose extension is the next number, with as many
        ''' digits: for example disk.001, disk.002 and disk.003.
        ''' </summary>
        Public Sub New(path As String)
            Dim extension As String = IO.Path.GetExtension(path)
            Dim stem As String = path.Substring(0, path.Length - extension.Length)
            Dim number As Integer = Integer.Parse(extension.Substring(1))
            Dim digits As New String("0"c, extension.Length - 1)
            Dim current As String = path

            Try
                Do
                    Dim segment As New FileStream(current, FileMode.Open, FileAccess.Read, FileShare.Read)
                    _segments.Add(segment)
                    _starts.Add(ImageLength)
                    ImageLength += segment.Length
                    number += 1
                    current = stem & "." & number.ToString(digits)
                Loop While File.Exists(current)
            Catch
                Dispose()
                Throw
            End Try
        End Sub

        Protected Overrides Function ReadAt(position As Long, buffer As Byte(), offset As Integer, count As Integer) As Integer
            ' The last segment starting at or before position holds it; an empty one never does.
            Dim index As Integer = _starts.FindLastIndex(Function(start) start <= position)
            Dim segment As FileStream = _segments(index)
            segment.Position = position - _starts(index)
            Return segment.Read(buffer, offset, count)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                For Each segment As FileStream In _segments
                    segment.Dispose()
                Next
                _segments.Clear()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
