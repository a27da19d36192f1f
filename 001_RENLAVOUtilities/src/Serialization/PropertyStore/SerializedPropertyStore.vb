' Reads a length-prefixed sequence of property storages, building each one straight from the
' reader until the declared length is used up or a storage reports its terminator. Storages with
' no properties are dropped. TryRead reports errors by returning False instead of throwing.
Imports System.IO
Imports System.Text
Imports RENLAVO.Utilities.Extensions

Namespace Serialization.PropertyStore
    Public Class SerializedPropertyStore
        Implements IBinaryTryReadable

        Private ReadOnly _encoding As Encoding
        Private ReadOnly _propertyStorage As List(Of SerializedPropertyStorage)

        ''' <summary>
        ''' The encoding is handed to every storage, which passes its code page on to each value.
        ''' </summary>
        Public Sub New(ByVal encoding As Encoding)
            If encoding Is Nothing Then
                Throw New ArgumentNullException("encoding")
            End If
            Me._encoding = encoding
            Me._propertyStorage = New List(Of SerializedPropertyStorage)
        End Sub

        Public ReadOnly Property PropertyStorage As List(Of SerializedPropertyStorage)
            Get
                Return Me._propertyStorage
            End Get
        End Property

        Public Function TryRead(ByVal br As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
            Dim pos As Long
            Dim sPropertyStorageEndPos As Long
            Dim storageSize As UInteger
            Dim propertyStorage As SerializedPropertyStorage

            Try
                storageSize = br.ReadUInt32()
                ' Taken before the length check, so that Finally also seeks from here when it fails.
                pos = br.BaseStream.Position
                ' A declared length that br.CanRead rejects yields False before any storage is
                ' parsed.
                If Not br.CanRead(storageSize) Then
                    Return False
                End If

                ' Unlike a storage's size, this length is counted from just after the size field:
                ' pos 20 and size 300 give an end of 320.
                sPropertyStorageEndPos = pos + CLng(storageSize)

                Do While br.BaseStream.Position < sPropertyStorageEndPos
                    propertyStorage = New SerializedPropertyStorage(br, Me._encoding)
                    ' A terminating storage ends the loop early even when bytes remain before the
                    ' declared end.
                    If propertyStorage.TerminatorFound Then
                        Exit Do
                    ElseIf propertyStorage.Properties.Count > 0 Then
                        Me.PropertyStorage.Add(propertyStorage)
                    End If
                Loop

                Return True
            Catch ' Ignore any errors
                Return False
            Finally
                ' Finally runs on success, failure and early return alike, so the next reader
                ' starts at pos + storageSize.
                br.BaseStream.Position = pos + CLng(storageSize)
            End Try
        End Function

    End Class

End Namespace
