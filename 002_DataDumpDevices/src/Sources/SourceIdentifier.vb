Imports System.IO
Imports System.Text.RegularExpressions

Namespace Global.DD.Sources

    ''' <summary>
    ''' Tells the kind of an image file from its signature and, where it has none, its name.
    ''' </summary>
    Friend NotInheritable Class SourceIdentifier

        ''' <summary>
        ''' A file that is missing or too short for a signature is told by its extension alone, so
        ''' the loader can report it with its own message.
        ''' </summary>
        Public Shared Function GetSourceType(path As String) As SourceType
            If String.IsNullOrEmpty(path) Then Return SourceType.Unknown

            Dim signature(7) As Byte
            Try
                If File.Exists(path) Then
                    Using stream As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
                        If stream.Read(signature, 0, 8) < 8 Then Array.Clear(signature, 0, 8)
                    End Using
                End If
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try

            Select Case BitConverter.ToInt64(signature, 0)
                ' "EVF" and "LVF" signatures of EWF segment files.
                Case 71787170167674437, 71787170167674444
                    Return SourceType.EnCase
                ' "EVF2" and "LEF2" signatures of EWF2 segment files.
                Case 36321323789997637, 36321323789993292
                    Return SourceType.Expert
            End Select
            ' "PK" local file header of a zip archive.
            If BitConverter.ToInt32(signature, 0) = &H4034B50 Then Return SourceType.Archive

            Dim extension As String = IO.Path.GetExtension(path).ToLowerInvariant()
            If Regex.IsMatch(extension, "^\.\d{3}$") Then Return SourceType.SplitRaw
            Select Case extension
                Case ".e01", ".l01", ".s01" : Return SourceType.EnCase
                Case ".ex01", ".lx01" : Return SourceType.Expert
                Case ".zip" : Return SourceType.Archive
                Case ".dd", ".raw" : Return SourceType.Raw
                Case ".img", ".ima", ".iso" : Return SourceType.Image
                Case Else : Return SourceType.Unknown
            End Select
        End Function

    End Class

End Namespace
