Imports System.IO
Imports System.Text

Namespace Extensions

    ''' <summary>
    ''' Provides a set of extension methods for objects of type <see cref="Stream"/>.
    ''' </summary>
    Public Module StreamExtension

        ''' <summary>
        ''' Determines whether the <paramref name="offset"/> indicates a valid position in the <paramref name="st"/> stream.
        ''' </summary>
        ''' <param name="st">The <see cref="Stream"/> instance that the offset should be evaluated against.</param>
        ''' <param name="offset">The offset into the <paramref name="st"/> stream.</param>
        ''' <returns>'True' if the <paramref name="offset"/> value falls within the valid range of the <paramref name="st"/> stream; otherwise 'False'.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function HasOffset(st As Stream, offset As Long) As Boolean
            ' A valid offset lies in 0 through Length - 1, so an offset equal to Length returns
            ' False; a 10-byte stream accepts 0 to 9. Reading Length needs a seekable stream.
            If offset >= 0 Then
                Return offset < st.Length
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Indicates whether the specified stream instance is either <c>Nothing</c> or has a zero-length.
        ''' </summary>
        ''' <param name="st">The stream to be evaluated.</param>
        ''' <returns><c>True</c> if the <paramref name="st"/> instance either empty or is <c>Nothing</c>; otherwise <c>False</c>.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function IsNullOrEmpty(st As Stream) As Boolean
            ' OrElse short-circuits, so Length is never read when st is Nothing.
            Return (st Is Nothing) OrElse (st.Length = 0)
        End Function

        ''' <summary>
        ''' Advances the position within the current stream by the number of bytes specified in the count parameter.
        ''' </summary>
        ''' <param name="st">The stream for which the number of <paramref name="count"/> object will be skipped.</param>
        ''' <param name="count">The number of bytes to skip.</param>
        ''' <returns>The new position within the current stream.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function Skip(st As Stream, count As Long) As Long
            ' The seek is relative to the current position, so a negative count moves backwards;
            ' the stream must support seeking.
            Return st.Seek(count, SeekOrigin.Current)
        End Function

        ''' <summary>
        ''' Converts the specified string to a <see cref="Stream"/> object.
        ''' </summary>
        ''' <param name="str">The string to be converted.</param>
        ''' <returns>A Stream object.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToStream(str As String) As Stream
            ' The returned MemoryStream starts at position 0 and holds the UTF-8 bytes with no
            ' preamble; the caller owns it and should dispose it.
            Return New MemoryStream(Encoding.UTF8.GetBytes(str))
        End Function

        ''' <summary>
        ''' Converts the specified string to a <see cref="Stream"/> object using the specified encoding.
        ''' </summary>
        ''' <param name="str">The string to be converted.</param>
        ''' <param name="enc">The character encoding to be used.</param>
        ''' <returns>A Stream object.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToStream(str As String, enc As Encoding) As Stream
            ' GetBytes writes no preamble, so the stream holds only the encoded characters; a
            ' Nothing enc throws here.
            Return New MemoryStream(enc.GetBytes(str))
        End Function

        ''' <summary>
        ''' Creates a sub-stream representing a portion of a <see cref="Stream"/> object.
        ''' </summary>
        ''' <param name="st">The <see cref="Stream"/> object used to generate the sub-stream.</param>
        ''' <param name="offset">The offset, in bytes, from the beginning of the stream to the start of the sub-stream.</param>
        ''' <param name="length">The length, in bytes, of the sub-stream.</param>
        ''' <returns>A Stream object.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToSubStream(st As Stream, offset As Long, length As Long) As Stream
            Return New SubStream(st, offset, length)
        End Function

        ''' <summary>
        ''' Creates a sub-stream starting from the current position of a <see cref="Stream"/> object.
        ''' </summary>
        ''' <param name="st">The <see cref="Stream"/> object used to generate the sub-stream.</param>
        ''' <param name="length">The length, in bytes, of the sub-stream.</param>
        ''' <returns>The sub-stream.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToSubStream(st As Stream, length As Long) As Stream
            ' The start offset is taken from st.Position at the moment of the call.
            Return New SubStream(st, st.Position, length)
        End Function

        ''' <summary>
        ''' Reads all bytes from the specified stream into a byte array.
        ''' </summary>
        ''' <param name="st">The stream to read.</param>
        ''' <returns>An array of byte values that contains the contents of the source stream.</returns>
        <Runtime.CompilerServices.Extension>
        Public Function ToArray(st As Stream) As Byte()
            ' A seekable stream is read from the start whatever its current position, and that
            ' position is restored afterwards.
            If st.CanSeek Then

                Dim pos As Long = st.Position

                Try
                    st.Position = 0

                    Using ms As New MemoryStream
                        st.CopyTo(ms)
                        Return ms.ToArray()
                    End Using

                Finally
                    ' Runs even when CopyTo throws, so the caller's position survives a failed
                    ' read.
                    st.Position = pos
                End Try
            Else

                ' Without seeking, only the bytes from the current position to the end are read,
                ' and the stream is left consumed.
                Using ms As New MemoryStream
                    st.CopyTo(ms)
                    Return ms.ToArray()
                End Using

            End If
        End Function

    End Module

End Namespace
