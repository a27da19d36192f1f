Namespace Shell
Partial Public Class GuidMap
    Public Const UnknownMap As String = "Unknown"

    Public Shared Function GetDisplayName(id As Guid) As String
        Return map.GetName(id)
    End Function

    Private Shared ReadOnly map As New NameTable()

    Private NotInheritable Partial Class NameTable
        Private ReadOnly _names As Dictionary(Of Guid, String)
        Private _loaded As Boolean

        Public Sub New()
            _names = New Dictionary(Of Guid, String)()
        End Sub

        Friend Function GetName(id As Guid) As String
            EnsureLoaded()
            Dim name As String = String.Empty
            If Not _names.TryGetValue(id, name) Then
                ' Ids not in the table get a resource text instead of null.
                Return ResourceStrings.hb(1013805177)
            End If
            Return name
        End Function

        Private Sub EnsureLoaded()
            If Not _loaded Then
                SyncLock Me
                    ' Checked again under the lock so a thread that waited does not run LoadNames a
                    ' second time.
                    If Not _loaded Then
                        LoadNames()
                        ' Set only after LoadNames returns, so if LoadNames throws, the flag stays false and
                        ' the next call retries the load.
                        _loaded = True
                    End If
                End SyncLock
            End If
        End Sub
    End Class

End Class
End Namespace
