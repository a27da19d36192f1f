' Reads a run of hidden items from a binary stream into this list, building each one through
' HiddenItemFactory, and lets callers fetch the first item of a given type.
Imports System.IO

Namespace Shell
Public Class HiddenItems
    Inherits List(Of HiddenItem)
    Implements IBinaryTryReadable

    Private ReadOnly _encoding As Text.Encoding

    Public Sub New(encoding As Text.Encoding)
        Me._encoding = encoding
    End Sub

    Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead

        Try

            While reader.BaseStream.Position < reader.BaseStream.Length

                Dim hiddenItemId As New HiddenItemId

                ' A failed ID read ends the loop, but the method still returns True; only an
                ' exception gives False.
                If hiddenItemId.TryRead(reader) Then

                    Dim hiddenItem = HiddenItemFactory.GetHiddenItem(hiddenItemId, _encoding)

                    ' Items the factory does not build, or whose own TryRead fails, are dropped
                    ' without stopping the loop.
                    If hiddenItem IsNot Nothing AndAlso hiddenItem.TryRead() Then
                        Me.Add(hiddenItem)
                    End If

                Else
                    Exit While
                End If

            End While

            Return True

        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the first item of type T, or Nothing when none is present.
    ''' </summary>
    Public Function GetHiddenItem(Of T As HiddenItem)() As T
        Return TryCast(Me.FirstOrDefault(Function(i) TypeOf i Is T), T)
    End Function

End Class
End Namespace
