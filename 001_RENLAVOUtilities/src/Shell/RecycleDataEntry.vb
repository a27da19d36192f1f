Imports RENLAVO.Utilities.Extensions
Imports System.IO
Imports System.Text

Namespace Shell
    ''' <summary>
    ''' One recycle bin index record. The record size picks the layout: 280, or 282 as a hidden
    ''' block passes it, for the narrow one and larger sizes for the wide one; others are rejected.
    ''' </summary>
    Public Class RecycleDataEntry
        Implements IBinaryTryReadable
        Private ReadOnly _encoding As Encoding
        Private ReadOnly _size As Integer
        Private _blockOffset As Int64
        Private _driveLetter As Char

        Public Sub New(ByVal encoding As Encoding, ByVal size As Integer)
            If encoding Is Nothing Then Throw New ArgumentNullException("encoding")
            _encoding = encoding
            _size = size
        End Sub

        Public ReadOnly Property OriginalFilePath As String

        Public ReadOnly Property Index As Int32

        Public ReadOnly Property DriveId As Int32

        Public ReadOnly Property DeletedDate As DateTime

        Public ReadOnly Property IsRemoved As Boolean

        Public ReadOnly Property FileSize As UInt32

        Public ReadOnly Property ShortName As String

        Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
            Try
                _blockOffset = reader.BaseStream.Position
                ' Layout: a 260-byte path in the given encoding, then index, drive number,
                ' deletion FILETIME and file size.
                If _size = 280 OrElse _size = 282 Then
                    Dim pathData = reader.ReadBytes(260)
                    _OriginalFilePath = _encoding.GetString(pathData).TrimEnd(Convert.ToChar(0))
                    ' A zero first byte marks a removed entry. Its first path character is then
                    ' rebuilt from the drive number.
                    _IsRemoved = pathData(0) = 0
                    _Index = reader.ReadInt32()
                    _DriveId = reader.ReadInt32()
                    _driveLetter = GetDriveLetter(DriveId)
                    If _IsRemoved Then
                        ' Drive number 2 with path "\0:\a.txt" becomes "C:\a.txt". An all-zero
                        ' path trims to empty, Substring throws and TryRead returns False.
                        _OriginalFilePath = _driveLetter & _OriginalFilePath.Substring(1)
                    End If
                    _DeletedDate = DateConverter.FromFiletime(reader.ReadInt64())
                    _FileSize = reader.ReadUInt32()
                    Return True
                ElseIf _size > 282 Then
                    ' Wider layout: a 260-byte ASCII short name, the same four fields, then a
                    ' 520-byte UTF-16 path of up to 260 characters.
                    Dim shortNameData = reader.ReadBytes(260)
                    _ShortName = Encoding.ASCII.GetString(shortNameData).TrimEnd(Convert.ToChar(0))
                    _IsRemoved = shortNameData(0) = 0
                    _Index = reader.ReadInt32()
                    _DriveId = reader.ReadInt32()
                    _driveLetter = GetDriveLetter(DriveId)
                    _DeletedDate = DateConverter.FromFiletime(reader.ReadInt64())
                    _FileSize = reader.ReadUInt32()
                    Dim pathData = reader.ReadBytes(520)
                    _OriginalFilePath = Encoding.Unicode.GetString(pathData).TrimEnd(Convert.ToChar(0))
                    If _IsRemoved Then
                        _OriginalFilePath = _driveLetter & _OriginalFilePath.Substring(1)
                    End If
                    Return True
                End If
                Return False
            Catch
                Return False
            End Try
        End Function

        Private Function GetDriveLetter(driveNumber As Integer) As Char
            ' Only the low byte counts: 0 gives 'A', 2 gives 'C', and 258 also gives 'C'.
            Return Convert.ToChar((driveNumber And 255) + 65)
        End Function

        Private Function ReadAsciiString(reader As BinaryReader, length As Integer, textEncoding As Encoding) As String
            Dim result As String = Nothing

            Dim buffer(0) As Byte
            Dim data = reader.ReadBytes(length)
            Dim terminatorIndex = ByteArrayExtension.IndexOf(data, buffer)
            ' Returns Nothing when the first byte is zero or no positive index comes back. Bytes
            ' after the first zero are dropped.
            If terminatorIndex > 0 Then
                result = textEncoding.GetString(data, 0, terminatorIndex)
            End If
            Return result
        End Function

    End Class
End Namespace
