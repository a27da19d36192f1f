' Decodes an extended folder hidden item block of at least 20 bytes. After the shared header it
' reads two DOS date-times and two 16-bit offsets, then follows those offsets to a UTF-16 long
' name and an ANSI resource string. From version 7 on, it returns to the byte after the offsets to
' read an MFT reference. FileSystemFolderExType maps a version number to a text label. A block
' shorter than 20 bytes, or any exception, makes TryRead return False.
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Shell


Namespace Shell
    Public Class HiddenItemFolderEx
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Public Property DateCreated As Date

        Public Property DateAccessed As Date

        Public Property Resource As String
        Public Property LongName As String

        Public Property MftReference As MftReference


        Public Overrides Function TryRead() As Boolean
            Try
                If _hiddenItemId.Size < 20 Then Return False

                CheckKnown()

                Using br As New IO.BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    br.Skip(HeaderSize)

                    DateCreated = DateConverter.FromWinDos(br.ReadUInt32)
                    DateAccessed = DateConverter.FromWinDos(br.ReadUInt32)

                    Dim longStringOffset As UInt32 = br.ReadUInt16()
                    Dim resourceOffset As UInt32 = br.ReadUInt16()
                    ' The position is saved here so the version 7 and later path can seek back to
                    ' it after the string reads have moved the stream.
                    Dim fileTagOffset As Long = br.BaseStream.Position
                    Dim isEofView As Boolean = longStringOffset < br.BaseStream.Length AndAlso resourceOffset < br.BaseStream.Length

                    ' Offsets are absolute within the block. An offset of 0, or one at or past the
                    ' end, leaves that string as Nothing.
                    If longStringOffset > 0 AndAlso longStringOffset < br.BaseStream.Length Then
                        br.BaseStream.Position = longStringOffset
                        Me.LongName = br.ReadNullTerminatedUnicodeString()
                    End If
                    If resourceOffset > 0 AndAlso resourceOffset < br.BaseStream.Length Then
                        br.BaseStream.Position = resourceOffset
                        Me.Resource = br.ReadNullTerminatedAnsiString(_encoding)
                    End If

                    If isEofView AndAlso br.BytesLeft > 2 Then
                        Me.Resource = br.ReadNullTerminatedUnicodeString()
                    End If

                    ' MftReference is set only when its own TryRead succeeds. On failure it stays
                    ' Nothing, while this method still returns True.
                    If Version >= 7 Then
                        br.BaseStream.Position = fileTagOffset
                        Dim fileTag As New MftReference()
                        If fileTag.TryRead(br) Then Me.MftReference = fileTag
                    End If
                    Return True
                End Using
            Catch
                Return False
            End Try
        End Function

        Private Sub CheckKnown()
            Dim a As Integer = 3
            Dim b As Integer = 2

            Dim val As String = FileSystemFolderExType(_hiddenItemId.Version)
        End Sub

        ''' <summary>
        ''' Versions 4, 5 and 6 and any unlisted value all get the same generic label; for example,
        ''' version 5 yields "FolderEx version 5".
        ''' </summary>
        Private Function FileSystemFolderExType(ByVal aVersion As UInt16) As String

            Select Case aVersion
                Case 3
                    Return "UIStateNotifyItem"
                Case 7
                    Return "WsSearchSerializablePropertyValue"
                Case 8
                    Return "AppsFolderNamespace"
                Case 9
                    Return "PkEx"
                Case 4, 5, 6
                    Return $"FolderEx version {aVersion}"
                Case Else
                    Return $"FolderEx version {aVersion}"
            End Select

        End Function
    End Class
End Namespace
