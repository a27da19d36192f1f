#If COMPILEPOWERPACK OrElse COMPILEDPOWERSTART OrElse COMPILERPOWERSTART Then
Imports System
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Namespace Shell
    ''' <summary>
    ''' Dynamic map of common Windows.Shell.PropertyKey PIDs to their canonical english display name such as "System.Size".
    ''' </summary>
    Partial Public Class PropertyKeyMap

        Public Const UnknownMap As String = "Unknown"

        ''' <summary>
        ''' One shared cache, so the map is filled at most once for all callers.
        ''' </summary>
        Private Shared ReadOnly _privates As New PropertyNameCache

        ''' <summary>Determine the display name of a property ID.</summary>
        ''' <param name="fmtid">Format ID.</param>
        ''' <param name="pid">Property ID.</param>
        ''' <returns>Display name, or a fallback text when the property is not known.</returns>
        Public Shared Function GetDisplayName(ByVal fmtid As Guid, ByVal pid As UInt32) As String
            GetDisplayName = _privates.GetName(fmtid, pid)
        End Function

        Partial Private NotInheritable Class PropertyNameCache

            'Key: PID Tuple
            ' Item1: System.Guid
            ' Item2: UInt32
            'Value: Display Name
            Private ReadOnly _shellpropertymap As New Dictionary(Of (fmtid As System.Guid, pid As UInt32), String)
            Private _shellpropertyinit As Boolean

            Friend Function GetName(ByVal fmtid As Guid, ByVal pid As UInt32) As String
                EnsureInitialize()
                Dim ret As String = Nothing
                'Key: PID Tuple
                ' Item1: System.Guid
                ' Item2: UInt32
                If Not _shellpropertymap.TryGetValue((fmtid, pid), ret) Then
                    ' A pair not in the map gets the fallback text from the resource strings,
                    ' never Nothing.
                    Return ResourceStrings.hb(1013805177)
                End If
                Return ret
            End Function

            Private Sub EnsureInitialize()
                If Not _shellpropertyinit Then
                    SyncLock Me
                        ' Check again inside the lock, because another thread may have filled the
                        ' map while this one waited.
                        If Not _shellpropertyinit Then
                            EnsureInitializeCore()
                            ' Set the flag only after the map is filled, so no thread skips the
                            ' lock and reads a half-filled map.
                            _shellpropertyinit = True
                        End If
                    End SyncLock
                End If
            End Sub

        End Class

    End Class

End Namespace
#End If
