' Loads a whole seekable stream into memory once, then searches that copy for byte sequences. The
' constructor rewinds the stream and fills a buffer sized from the stream's length.
' IndexOfSequence scans only that buffer and never touches the stream again.
#Region "Using Directives"
Imports System.IO
#End Region

Public Class BufferedStreamSearcher

#Region "Private Fields"
  Private ReadOnly buffer() As Byte
  Private ReadOnly readBufferLength As Integer
#End Region

#Region "Constructors"

  Public Sub New(ByVal stream As Stream)
    If stream Is Nothing Then
      Throw New ArgumentNullException("stream")
    Else
      ' The stream length is converted to Integer, so a stream longer than Integer.MaxValue bytes
      ' makes this conversion throw.
      Me.readBufferLength = CType(stream.Length, Integer)
      Me.buffer = New Byte(readBufferLength - 1) {}
      stream.Seek(0, SeekOrigin.Begin)
      ' Read may return fewer bytes than asked, so it is called until the buffer is full or the
      ' stream ends.
      Dim total As Integer = 0, count As Integer = -1
      While total < readBufferLength AndAlso count <> 0
        count = stream.Read(Me.buffer, total, readBufferLength - total)
        total += count
      End While
    End If
  End Sub ' New

#End Region

#Region "Public Methods/Properties"

#Region "Properties"

  Public ReadOnly Property BufferLength As Integer
    Get
      Return Me.readBufferLength
    End Get
  End Property ' BufferLength

#End Region

#Region "Methods"

  ''' <summary>
  ''' Tries each start position and compares byte by byte, returning the first match or -1. A
  ''' sequence longer than the buffer makes the outer range empty, so the result is -1.
  ''' </summary>
  Public Function IndexOfSequence(ByVal sequence() As Byte) As Integer
    If sequence Is Nothing Then
      Throw New ArgumentNullException("sequence")
    Else
      Dim intSequenceLength As Integer = sequence.Length
      If intSequenceLength = 0 Then
        Throw New ArgumentException("0-length sequences are not allowed.", "sequence")
      Else
        For i As Integer = 0 To readBufferLength - intSequenceLength
          Dim blnFound As Boolean = True

          For j As Integer = 0 To intSequenceLength - 1
            If (buffer(i + j) <> sequence(j)) Then
              blnFound = False
              Exit For
            End If
          Next

          If blnFound Then
            Return i
          End If
        Next
      End If
    End If

    Return -1
  End Function ' IndexOfSequence

#End Region

#End Region

End Class ' BufferedStreamSearcher
