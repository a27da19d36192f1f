Imports System.IO
Imports RENLAVO.Utilities.Extensions

Namespace Shell
    Public Class HiddenItemFinder

        Private Shared ReadOnly HiddenUriFragment As Byte() = {&H0, &HEF, &HBE}

        ''' <summary>
        ''' Finds the offset of the hidden item within the binary data by searching for its signature
        ''' and checking it against the size stored at the end of the array.
        ''' </summary>
        ''' <param name="br">A <see cref="BinaryReader">binary reader.</see></param>
        ''' <returns>Returns -1 when the position can not be determined.</returns>
        Public Shared Function GetOffset(ByVal br As IO.BinaryReader) As Integer

            ' The position is restored in Finally, so callers keep their place whether or not a
            ' match is found.
            Dim startPosition As Long = br.BaseStream.Position
            Try

                Dim searcher As New BufferedStreamSearcher(br.BaseStream)
                ' The item is taken to start 5 bytes before the signature. A search result below 5
                ' gives a negative offset, and -1 is returned.
                Dim offset As Integer = searcher.IndexOfSequence(HiddenUriFragment) - 5

                If offset > -1 Then
                    ' The last UInt16 of the data is a stored size, and 2 is taken off it. An
                    ' offset 2 below that value is accepted. Otherwise the offset must lie between
                    ' 12 and the length minus 10.
                    br.BaseStream.Seek(-2, SeekOrigin.End)
                    Dim length As Integer = br.ReadUInt16 - 2

                    If offset + 2 = length Then Return offset
                    If offset >= 12 AndAlso offset <= br.BaseStream.Length - 10 Then
                        Return offset
                    End If
                End If
                Return -1
            Finally
                br.BaseStream.Position = startPosition
            End Try

        End Function
    End Class
End Namespace
