' Decodes a hidden item block that carries file attributes. Blocks under 12 bytes are rejected.
' Version 0 reads a 16-bit value after the shared header as IO.FileAttributes flags, and other
' versions keep the raw block in Data. Exceptions while reading make TryRead return False.
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Shell
Imports Newtonsoft.Json
Imports System.IO

Namespace Shell
    Public Class HiddenItemFileAttributes
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        ''' <summary>
        ''' Gets the attributes.
        ''' </summary>
        ''' <value> One or more of the <seealso cref="IO.FileAttributes"/>. </value>
        Public ReadOnly Property FileAttributes As IO.FileAttributes

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data As Byte()

        Public Overrides Function TryRead() As Boolean
            Try
                ' The size check runs before any stream is opened. A True result from
                ' DataFormat.Requires returns False and leaves both FileAttributes and Data unset.
                If DataFormat.Requires(_hiddenItemId.Size >= 12, $"{Name} size {_hiddenItemId.Size} should be at least 
12 bytes. 
This format was determined from analyzing binary data.", "File Attributes", "Shell/Items/Attributes.cs") Then
                    Return False
                End If

                Using br As New IO.BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    br.Skip(HeaderSize)
                    Select Case _version
                        Case 0
                            ' Only 16 bits are read, so flags above &HFFFF never appear. For
                            ' example, a stored value of &H10 yields FileAttributes.Directory.
                            _FileAttributes = CType(br.ReadUInt16(), IO.FileAttributes)
                        Case Else
                            _Data = _hiddenItemId.Data
                    End Select
                End Using
                Return True
            Catch
                Return False

            End Try

        End Function

    End Class
End Namespace
