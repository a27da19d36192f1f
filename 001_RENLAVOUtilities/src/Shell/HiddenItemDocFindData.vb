' Decodes a hidden item block. In version 0, the shared header is followed by two 16-bit fields
' and three 32-bit fields, and then optionally by a parent item ID list that fills the rest of the
' block. Other versions keep the raw bytes in Data. Any exception while reading makes TryRead
' return False.
Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Shell
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates


Namespace Shell
    Public Class HiddenItemDocFindData
        Inherits HiddenItem

        Public Sub New(hiddenItemId As HiddenItemId, encoding As Text.Encoding)
            MyBase.New(hiddenItemId, hiddenItemId?.Id.ToString(), encoding)
        End Sub

        Public ReadOnly Property Folder As UInt16
        Public ReadOnly Property Flags As UInt16
        Public ReadOnly Property Row As UInt32
        Public ReadOnly Property ItemId As UInt32
        Public ReadOnly Property Rank As UInt32
        Public ReadOnly Property Parent As ItemIDList

        <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
        Public ReadOnly Property Data As Byte()

        Public Overrides Function TryRead() As Boolean
            Try
                Using br As New IO.BinaryReader(_hiddenItemId.Data.ToMemoryStream())
                    br.Skip(HeaderSize)
                    Select Case _version
                        Case 0
                            _Folder = br.ReadUInt16()
                            _Flags = br.ReadUInt16()
                            _Row = br.ReadUInt32()
                            _ItemId = br.ReadUInt32()
                            _Rank = br.ReadUInt32()
                            ' The bytes left after the 16 fixed bytes become the list's size; for
                            ' example, 10 remaining bytes give a 10-byte list. Two or fewer
                            ' remaining bytes count as no list, which leaves Parent as Nothing.
                            ' CUShort throws above 65535, and the Catch turns that into False.
                            If br.BytesLeft > 2 Then
                                _Parent = New ItemIDList(CUShort(br.BytesLeft))
                                _Parent.ReadFrom(br)
                            End If
                            ParseParent(_Parent)
                            br.BytesLeft()

                        Case Else
                            _Data = _hiddenItemId.Data
                    End Select
                End Using
                Return True
            Catch
                Return False
            End Try
        End Function

        Private Sub ParseParent(idLst As ItemIDList)

        End Sub
    End Class
End Namespace
