' Maps an operating system major and minor version pair to a display name read from
' OperatingSystemNames, keeping no state between calls. Every pair that no case matches, including
' an unknown minor version under a known major version, gets the GetResourceString1 text.
Imports System.Security

''' <summary>Provides OS information.</summary>
''' <remarks>https://msdn.microsoft.com/en-us/library/system.environment.osversion(v=vs.110).aspx</remarks>
Public Class OperatingSystem

    ''' <summary>Retrieves the name of the operating system (based on it's version).</summary>
    ''' <param name="majorVersion">Operating system major version.</param>
    ''' <param name="minorVersion">Operating system minor version.</param>
    ''' <see cref="System.Environment.OSVersion"/>
    Public Shared Function GetOSNameFromVersion(majorVersion As Integer, minorVersion As Integer) As String
        ' The outer selection is on major versions 5, 6 and 10, and the inner one is on the minor
        ' version. For example, (6, 1) returns GetResourceString4, while (6, 4) falls through to
        ' GetResourceString1.
        Select Case majorVersion
            Case 5
                Select Case minorVersion
                    Case 0
                        Return OperatingSystemNames.GetResourceString3()
                    Case 1
                        Return OperatingSystemNames.GetResourceString9()
                    Case 2
                        Return OperatingSystemNames.GetResourceString8()
                    ' Under major 5, a negative minor version or one above 2 takes the shared
                    ' fallback.
                    Case Else
                        Return OperatingSystemNames.GetResourceString1()
                End Select
            Case 6
                Select Case minorVersion
                    Case 0
                        Return OperatingSystemNames.GetResourceString7()
                    Case 1
                        Return OperatingSystemNames.GetResourceString4()
                    Case 2
                        Return OperatingSystemNames.GetResourceString5()
                    Case 3
                        Return OperatingSystemNames.GetResourceString6()
                    Case Else
                        Return OperatingSystemNames.GetResourceString1()
                End Select
            ' Only minor 0 has its own name under major 10, so (10, 1) gives the fallback.
            Case 10
                Select Case minorVersion
                    Case 0
                        Return OperatingSystemNames.GetResourceString2()
                    Case Else
                        Return OperatingSystemNames.GetResourceString1()
                End Select
            ' Any other major version, such as 4 or 11, also returns the fallback text.
            Case Else
                Return OperatingSystemNames.GetResourceString1()
        End Select
    End Function
End Class
