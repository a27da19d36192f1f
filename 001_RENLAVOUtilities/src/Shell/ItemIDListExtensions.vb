' Turns an ID list into the native PIDL byte layout and hands it to shell32 to recover a
' file-system path or a desktop parsing name. Both resolvers build a CoTaskMem copy of the PIDL,
' call the shell, and free the copy in Finally, returning Nothing on failure.
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Shell
Public Module ItemIDListExtensions

    <DllImport("shell32.dll", EntryPoint:="SHGetPathFromIDListW", CharSet:=CharSet.Unicode)>
    Private Function SHGetPathFromIDListW(pidl As IntPtr, <Out()> pszPath As StringBuilder) As Boolean
    End Function

    <DllImport("shell32.dll", EntryPoint:="SHGetNameFromIDList", CharSet:=CharSet.Unicode)>
    Private Function SHGetNameFromIDList(pidl As IntPtr, sigdnName As SIGDN, ByRef ppszName As IntPtr) As Integer
    End Function

    <DllImport("ole32.dll", EntryPoint:="CoTaskMemFree")>
    Private Sub CoTaskMemFree(pv As IntPtr)
    End Sub

    Public Function ToPIDLBytes(list As IIDList) As Byte()

        Dim pidlStream As New MemoryStream()

        For Each itemId In list.Items

            ' Length counts the two size bytes, so an item with 3 data bytes writes 05 00 followed
            ' by its 3 bytes.
            Dim length = itemId.Length

            pidlStream.Write(System.BitConverter.GetBytes(length), 0, 2)
            pidlStream.Write(itemId.Data, 0, itemId.Data.Length)

        Next

        ' Two zero bytes terminate the PIDL, so a single 3-byte item yields 7 bytes in all.
        pidlStream.WriteByte(0)
        pidlStream.WriteByte(0)

        Return pidlStream.ToArray()

    End Function

    ''' <summary>
    ''' The caller owns the returned block and must release it with Marshal.FreeCoTaskMem.
    ''' </summary>
    Public Function ToPIDLPointer(list As IIDList) As IntPtr
        Dim pidl = ToPIDLBytes(list)
        Dim pidlPointer = Marshal.AllocCoTaskMem(pidl.Length)
        Marshal.Copy(pidl, 0, pidlPointer, pidl.Length)
        Return pidlPointer
    End Function

    Public Function ResolveFileSystemPath(list As IIDList) As String

        Dim pidlPointer = ToPIDLPointer(list)

        Try

            ' This buffer holds up to 260 characters for the path the shell writes.
            Dim stringBuilder As New Text.StringBuilder(260)

            If SHGetPathFromIDListW(pidlPointer, stringBuilder) Then
                Return stringBuilder.ToString()
            End If

            Return Nothing

        Catch ex As Exception
            Return Nothing
        Finally
            Marshal.FreeCoTaskMem(pidlPointer)
        End Try

    End Function

    Public Function ResolveShellParsingName(list As IIDList) As String

        Dim pidl = ToPIDLPointer(list)

        Try

            Dim ppszName As IntPtr = IntPtr.Zero

            ' A zero HRESULT means success; the shell-allocated string is copied into a managed
            ' string before CoTaskMemFree releases it.
            If SHGetNameFromIDList(pidl, SIGDN.DESKTOPABSOLUTEPARSING, ppszName) = 0 Then

                If ppszName <> IntPtr.Zero Then

                    Dim displayName As String = Marshal.PtrToStringUni(ppszName)

                    CoTaskMemFree(ppszName)

                    Return displayName

                End If

            End If

            Return Nothing

        Catch ex As Exception
            Return Nothing
        Finally
            Marshal.FreeCoTaskMem(pidl)
        End Try

    End Function

    Public Enum SIGDN As UInteger
        NORMALDISPLAY = &H0UI
        DESKTOPABSOLUTEPARSING = &H80028000UI
        FILESYSPATH = &H80058000UI
        URL = &H80068000UI
    End Enum

End Module
End Namespace
