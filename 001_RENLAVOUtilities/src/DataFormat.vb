' Holds a static check helper that reports whether a condition fails.
Imports System.Runtime.CompilerServices

Public Class DataFormat
    Public Shared Function Requires(ByVal condition As Boolean, Optional ByVal message As String = Nothing, <CallerMemberName>
                                    Optional ByVal memberName As String = Nothing, <System.Runtime.CompilerServices.CallerFilePath>
                                    Optional ByVal sourcefilePath As String = Nothing) As Boolean
        ' The result is inverted, so True means the requirement is not met: Requires(count > 0)
        ' with count 5 returns False.
        Return Not condition
    End Function

    Public Shared Sub ProcessingError(ByVal ex As Exception, <System.Runtime.CompilerServices.CallerMemberName>
                                      Optional ByVal memberName As String = Nothing, <System.Runtime.CompilerServices.CallerFilePath>
                                      Optional ByVal sourcefilePath As String = Nothing)
    End Sub
End Class
