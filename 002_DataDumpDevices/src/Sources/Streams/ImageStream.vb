Imports System.IO

Namespace Global.DD.Sources.Streams

    ''' <summary>
    ''' Base of the read-only, seekable streams over image files. A derived class sets the length
    ''' and reads the bytes at a position; this class keeps the position.
    ''' </summary>
    Friend MustInherit Class ImageStream
        Inherits Stream

        Private _position As Long

        ''' <summary>The length of the data the image holds, not of its files.</summary>
        Protected ImageLength As Long

        ''' <summary>
        ''' Reads up to count bytes at position, which lies below the length, and returns how many
        ''' were read. Zero means the image files hold less than the length.
        ''' </summary>
        Protected MustOverride Function ReadAt(position As Long, buffer As Byte(), offset As Integer, count As Integer) As Integer

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Return ImageLength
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

        ''' <summary>
        ''' Reads until count bytes are read or the end of the image is reached.
        ''' </summary>
        Public Overrides Function Read(buffer As Byte(), offset As Integer, count As Integer) As Integer
            Dim total As Integer = 0
            count = CInt(Math.Min(count, Math.Max(0L, ImageLength - _position)))

            Do While total < count
                Dim done As Integer = ReadAt(_position, buffer, offset + total, count - total)
                If done <= 0 Then Exit Do
                _position += done
                total += done
            Loop

            Return total
        End Function

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Select Case origin
                Case SeekOrigin.Begin : Position = offset
                Case SeekOrigin.Current : Position = _position + offset
                Case Else : Position = ImageLength + offset
            End Select
            Return _position
        End Function

        Public Overrides Sub Flush()
        End Sub

        Public Overrides Sub SetLength(value As Long)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Write(buffer As Byte(), offset As Integer, count As Integer)
            Throw New NotSupportedException()
        End Sub

    End Class

End Namespace
