Imports RENLAVO.Utilities.Extensions
Imports RENLAVO.Utilities.Serialization.PropertyStore
Imports RENLAVO.Utilities.Shell
Imports System.IO
Imports System.Text

Namespace Shell
    ''' <summary>
    ''' Reads one size-prefixed property storage block. BlockSize counts the bytes after its own
    ''' UInt16 field.
    ''' </summary>
    Public Class PropertyStorageItem
        Implements IBinaryTryReadable
        Public Const Signature As UInt32 = &H23A3DFD5UI
        Private ReadOnly _encoding As Encoding

        Public Sub New(encoding As Encoding)
            _encoding = encoding
        End Sub

        Public ReadOnly Property BlockOffset As Int64

        Public ReadOnly Property BlockSize As UInt16

        Public Property PropertyStorage As SerializedPropertyStorage

        Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
            Try
                _BlockSize = reader.ReadUInt16()
                ' The offset is taken after the size field. A size field at 100 with BlockSize 64
                ' gives BlockOffset 102 and a block end of 166.
                _BlockOffset = reader.BaseStream.Position

                ' Blocks that would run past the stream are rejected before their contents are
                ' read.
                If Me.BlockOffset + Me.BlockSize > reader.BaseStream.Length Then
                    Return False
                End If

                ' Read signature
                Dim readSignature = reader.ReadUInt32()

                If readSignature <> Signature Then
                    Return False
                End If

                Dim propertyStorageLength = reader.ReadUInt16()
                ' Read padding
                Dim paddingLength = reader.ReadUInt16()

                ' Skip padding
                If paddingLength > 0 Then
                    reader.Skip(paddingLength)
                End If

                ' Read property storage data
                If propertyStorageLength > 0 Then
                    Me.PropertyStorage = New SerializedPropertyStorage(reader, _encoding)
                End If

                Return True

            Catch
                Return False
            Finally
                ' This runs on every exit, including the early False returns, so the caller
                ' resumes at the next block whatever the storage parser consumed.
                reader.BaseStream.Position = Me.BlockOffset + Me.BlockSize
            End Try
        End Function

    End Class
End Namespace
