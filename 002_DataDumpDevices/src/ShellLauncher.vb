' Hands paths to the Windows shell through Process.Start. The methods differ in how they guard
' input and handle failure. OpenPath and RevealInExplorer swallow any exception silently, while
' OpenFile and OpenFolder show an error box titled from MessageResources2.
Imports System.Diagnostics

Friend NotInheritable Class ShellLauncher

    Friend Shared Sub OpenPath(path As String)
        If Not String.IsNullOrEmpty(path) Then
            Try
                Process.Start(path)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Friend Shared Sub OpenFile(path As String)
        If Not String.IsNullOrEmpty(path) Then
            Dim ext As String = IO.Path.GetExtension(path).ToLowerInvariant()
            ' The extension is lowercased first, so "Data.GRID" also gives ".grid" and is skipped
            ' without any message.
            If Not ext = ".grid" Then
                Try
                    ' A missing file is skipped quietly. Only an exception thrown while starting
                    ' the process reaches the message box.
                    If IO.File.Exists(path) Then
                        Process.Start("explorer.exe", path)
                    End If
                Catch ex As Exception
                    DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, MessageResources2.GetMessage31(),
                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End If
    End Sub

    Friend Shared Sub OpenFolder(ByVal dir As String)
        Try
            If IO.Directory.Exists(dir) Then
                Process.Start(dir)
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, MessageResources2.GetMessage32(),
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Friend Shared Sub RevealInExplorer(path As String)
        Try
            ' "/select," opens the containing folder with the item highlighted. The quotes keep
            ' paths with spaces intact, and the path itself is not checked first.
            Process.Start("explorer.exe", String.Format("/select,""{0}""", path))
        Catch
        End Try
    End Sub
End Class
