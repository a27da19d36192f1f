Imports RENLAVO.Utilities.Serialization.PropertyStore
Imports RENLAVO.Utilities.Shell
Imports System.IO
Imports System.Text

Namespace Shell
    ''' <summary>
    ''' Reads consecutive property storages until a terminator or an end offset. A size of 0 means
    ''' reading to the end of the stream.
    ''' </summary>
    Public Class PropertyStoreItem
        Implements IBinaryTryReadable
        Private ReadOnly PropertyStoreList As List(Of SerializedPropertyStorage)
        Private ReadOnly _encoding As Encoding
        Private ReadOnly _size As Integer

        Public Sub New(encoding As Encoding, Optional size As UInt16 = 0)
            If encoding Is Nothing Then Throw New ArgumentNullException("encoding")
            _encoding = encoding
            _size = size
            PropertyStoreList = New List(Of SerializedPropertyStorage)
        End Sub

        ''' <summary>
        ''' This is the internal list itself. Repeated TryRead calls append to it, and storages
        ''' added before a failure stay in it.
        ''' </summary>
        Public ReadOnly Property PropertyStore As List(Of SerializedPropertyStorage)
            Get
                Return PropertyStoreList
            End Get
        End Property

        Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
            Dim endOffset As Int64
            Try
                Dim startOffset = reader.BaseStream.Position
                If _size > 0 Then
                    endOffset = startOffset + _size
                Else
                    endOffset = reader.BaseStream.Length
                End If
                ' Read property storage values
                Dim nextStore As SerializedPropertyStorage
                ' The terminator storage is not added. The end moves to just past it, so the
                ' reader stops there rather than at the nominal end.
                Do While reader.BaseStream.Position < endOffset
                    nextStore = New SerializedPropertyStorage(reader, _encoding)
                    If nextStore.TerminatorFound Then
                        endOffset = reader.BaseStream.Position
                        Exit Do
                    Else
                        PropertyStoreList.Add(nextStore)
                    End If
                Loop
                Return True
            Catch
                Return False
            Finally
                reader.BaseStream.Position = endOffset
            End Try
        End Function

    End Class
End Namespace
