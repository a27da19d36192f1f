Imports System.IO

''' <summary>
''' Provides a method that can load a file in the file signature while specifying a caret offset at which the view of the file has to scroll to and the caret placed at that location.
''' </summary>
Public Class WinHexScript

#Region " Fields "

    ''' <summary>
    ''' The file path of the opened program.
    ''' </summary>
    Private fileName As String = String.Empty

    ''' <summary>
    ''' Specifies the file signature offset.
    ''' </summary>
    Private signature As Long

    ''' <summary>
    ''' Specifies the temp-filepath.
    ''' </summary>
    Private scriptPath As String = String.Empty

    ''' <summary>
    ''' Specifies the securePath of the program end-point.
    ''' </summary>
    Private ReadOnly securePath As String = String.Empty

#End Region

#Region " Ctr "

    ''' <summary>
    ''' Creates a new instance of the WinHexScript with the factory's access modifier 'Public', with <c>securePath</c> field initialised.
    ''' </summary>
    Public Sub New()
        ' The program path is resolved once here. If it is not found, securePath stays empty
        ' and Process.Start in Run throws InvalidOperationException.
        securePath = GetSecurePath()
    End Sub

#End Region

#Region "Method"

    ''' <summary>
    ''' Opens the specified file in the program and moves to the specified offset.
    ''' </summary>
    ''' <param name="filePath">The file path to open.</param>
    ''' <param name="offset">The offset to go to.</param>
    Public Sub LoadFile(filePath As String, offset As Long)
        fileName = filePath
        signature = offset

        Run(fileName, signature)
    End Sub

    ''' <summary>
    ''' Gets the secure program filepath.
    ''' </summary>
    ''' <returns>The file path of the program.</returns>
    Private Function GetSecurePath() As String
        Dim filePath As String
        Dim sp_x86 As String
        Dim sp As String

        Dim appName As String = ResourceStrings.hb(1013400984)
        Dim dirName As String = ResourceStrings.hb(1013400967)

        ' x86Folder holds the x86 folder and nativeFolder the native one, so the x86
        ' location is probed first.
        Dim x86Folder As String = Environment.
                                     GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
        Dim nativeFolder As String = Environment.
                                        GetFolderPath(Environment.SpecialFolder.ProgramFiles)

        sp_x86 = Path.Combine(x86Folder, dirName, appName)

        If File.Exists(sp_x86) Then

            filePath = sp_x86
        Else

            sp = Path.Combine(nativeFolder, dirName, appName)

            If File.Exists(sp) Then

                filePath = sp
            Else

                ' When the program is in neither folder, an empty path is returned here rather
                ' than an exception.
                filePath = String.Empty
            End If
        End If

        Return filePath
    End Function

    ''' <summary>
    ''' Run the program with a scriptfile with the correct arguments to open a file and goto an offset location.
    ''' </summary>
    ''' <param name="filePath">The file path to open.</param>
    ''' <param name="offset">The offset relative to the signature to go.</param>
    Private Sub Run(filePath As String, offset As Long)

        Try

            ' GetTempFileName creates an empty file under its returned name, which is deleted
            ' again. Appending .wsc gives a different path; a later call may get the same name
            ' back, so append:=False starts the script file afresh.
            Dim tempPath As String = Path.GetTempFileName()
            File.Delete(tempPath)
            scriptPath = tempPath & ".wsc"

            Using sw As StreamWriter = New StreamWriter(scriptPath, append:=False)
                ' The path is quoted so that spaces survive; Windows file names cannot contain
                ' a double quote.
                sw.WriteLine("load """ & filePath & """ readonly ")
                sw.WriteLine("goto " & CStr(offset))
            End Using

            Dim psi As ProcessStartInfo = New ProcessStartInfo() With {
                .WindowStyle = ProcessWindowStyle.Normal,
                .FileName = securePath,
                .Arguments = """" & scriptPath & """"
            }

            ' Start returns without waiting for the program. Deleting the script right after
            ' this call could remove it before the program reads it.
            Process.Start(psi)?.Dispose()

        Catch Ex As Exception

            ' Throw without an argument keeps the original stack trace.
            Throw

        End Try

    End Sub

#End Region

End Class
