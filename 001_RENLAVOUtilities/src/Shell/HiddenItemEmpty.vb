' Decodes a hidden item block by version. Version 0 and version 3 each have their own reader, and
' other versions keep the raw block in Data. Both readers start just past the shared header but
' seek to absolute stream positions, so every offset counts from the block's first byte. Version 3
' fills both dates and the long name and resource strings, while version 0 may fill only the long
' name. A reader returning False, or any exception, makes TryRead return False.
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Shell
Imports Newtonsoft.Json


Namespace Shell
    Public Class HiddenItemEmpty
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DateCreated As Date?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property DateAccessed As Date?

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property Resource As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public Property LongName As String

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data As Byte()

        Public Overrides Function TryRead() As Boolean
            Try
                Using br As New IO.BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    br.Skip(HeaderSize)
                    Select Case _version
                        Case 0
                            If Not TryReadVersion0(br) Then Return False
                        Case 3
                            If Not TryReadVersion3(br) Then Return False
                        Case Else
                            _Data = _hiddenItemId.Data
                    End Select
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Chooses by the block's recorded Size. Blocks of 14 and 42 bytes keep the raw data, and
        ''' the 42-byte form also reads a GUID right after the header. Any other size reads a
        ''' null-terminated UTF-16 long name at the fixed position 10 (&amp;HA), but only when the
        ''' stream is longer than 10 bytes.
        ''' </summary>
        Private Function TryReadVersion0(ByVal br As IO.BinaryReader) As Boolean

            ' A True result from DataFormat.Requires makes this reader keep the whole block in
            ' Data and report False.
            If DataFormat.Requires(br.BaseStream.Length >= 14, $"Should have length not less than 14. Length is {br.BaseStream.Length}", "OfflineFolder", "Shell/Items/Empty.cs") Then
                _Data = _hiddenItemId.Data
                Return False
            ElseIf _hiddenItemId.Size = 14 Then
                _Data = _hiddenItemId.Data
            ElseIf _hiddenItemId.Size = 42 Then
                br.BaseStream.Position = HeaderSize
                Dim folderId As Guid = br.ReadGuid()
                GuidMap.GetDisplayName(folderId)
                _Data = _hiddenItemId.Data
            Else
                br.BaseStream.Position = HeaderSize
                br.ReadUInt16()
                Dim offsetA As UInt32 = &HA
                If offsetA > 0 AndAlso offsetA < br.BaseStream.Length() Then
                    br.BaseStream.Position = offsetA
                    Me.LongName = br.ReadNullTerminatedUnicodeString()
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reads two 32-bit DOS date-times and then two 16-bit offsets measured from the block
        ''' start. For example, a long name offset of 22 in a 40-byte block seeks to byte 22 and
        ''' reads UTF-16 from there. An offset of 0, or one at or past the end, skips that string.
        ''' </summary>
        Private Function TryReadVersion3(ByVal br As IO.BinaryReader) As Boolean

            If DataFormat.Requires(br.BaseStream.Length >= 22, $"Should have length not less than 22. Length is {br.BaseStream.Length}", "OfflineFolder", "Shell/Items/Empty.cs") Then
                _Data = _hiddenItemId.Data
                Return False
            End If
            DateCreated = DateConverter.FromWinDos(br.ReadUInt32())
            DateAccessed = DateConverter.FromWinDos(br.ReadUInt32())
            Dim longNameOffset As UInt32 = br.ReadUInt16()
            Dim resourceOffset As UInt32 = br.ReadUInt16()
            Dim fileTagOffset As Long = br.BaseStream.Position
            Dim isEofView As Boolean = longNameOffset < br.BaseStream.Length AndAlso resourceOffset < br.BaseStream.Length

            If longNameOffset > 0 AndAlso longNameOffset < br.BaseStream.Length() Then
                br.BaseStream.Position = longNameOffset
                Me.LongName = br.ReadNullTerminatedUnicodeString()
            End If
            If resourceOffset > 0 AndAlso resourceOffset < br.BaseStream.Length() Then
                br.BaseStream.Position = resourceOffset
                Me.Resource = br.ReadNullTerminatedAnsiString(_encoding)
            End If

            ' When both offsets lie inside the block and more than 2 bytes remain after the last
            ' string read, a UTF-16 string read from the current position replaces the ANSI
            ' Resource.
            If isEofView AndAlso br.BytesLeft > 2 Then
                Me.Resource = br.ReadNullTerminatedUnicodeString()
            End If

            Return True
        End Function

    End Class
End Namespace
