' Shows the shell's modern file open dialog through COM in folder-picking mode, optionally
' allowing several folders. Before ShowDialog, SelectedPath sets the starting folder; afterwards
' it holds the chosen folder. In multi-select mode the chosen paths go into MultipleSelectedPaths
' instead. Each ShowDialog call creates its own dialog and releases it before returning.
#Region "Using Directives"
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
#End Region

Namespace Components

Public Class FolderBrowserNative
  Implements IDisposable

#Region "Private Fields"

  ''' <summary>
  ''' The parameterless constructor leaves this False and the list Nothing, so MultipleSelectedPaths
  ''' returns Nothing in that case.
  ''' </summary>
  Private ReadOnly allowMultiSelect As Boolean = False
  Private ReadOnly readMultiSelectPath As List(Of String)
  Private readSelectedPath As String
  Private isDisposed As Boolean

#End Region

#Region "Constructors"

  Public Sub New()
    MyBase.New
  End Sub ' New

  Public Sub New(ByVal allowMultiSelect As Boolean)
    MyBase.New
    Me.allowMultiSelect = allowMultiSelect

    If Me.allowMultiSelect Then
      readMultiSelectPath = New List(Of String)()
    End If ' End If
  End Sub ' New

#End Region

#Region "Properties"

  Public Property SelectedPath() As String
    Get
      Return readSelectedPath
    End Get
    Set(ByVal value As String)
      readSelectedPath = value
    End Set
  End Property ' SelectedPath

  Public ReadOnly Property MultipleSelectedPaths() As List(Of String)
    Get
      Return readMultiSelectPath
    End Get
  End Property ' MultipleSelectedPaths

#End Region

#Region "Methods"

  Public Function ShowDialog(ByVal owner As IWin32Window) As DialogResult
    Dim ownerHandle As IntPtr
    ' Without an owner, the dialog is parented to the calling thread's active window.
    ownerHandle = If(owner Is Nothing, GetActiveWindow(), owner.Handle)

    Dim dialog As IFileOpenDialog = DirectCast(New FileOpenDialogRcw(), IFileOpenDialog)
    Try
      Dim shell As IShellItem = Nothing

      If Not String.IsNullOrEmpty(SelectedPath) Then
        Dim pathPidl As IntPtr
        Dim Attr As UInteger = 0
        ' The path becomes a PIDL and then a shell item. The item is released right after
        ' SetFolder, and the PIDL is freed whether or not the item was made. If the path cannot be
        ' resolved, the dialog opens at its default folder.
        If ShellNative.SHILCreateFromPath(SelectedPath, pathPidl, Attr) = HResult.Ok Then
          If ShellNative.SHCreateShellItem(IntPtr.Zero, IntPtr.Zero, pathPidl, shell) = HResult.Ok Then
            dialog.SetFolder(shell)
            Marshal.ReleaseComObject(shell)
          End If
          Marshal.FreeCoTaskMem(pathPidl)
        End If
      End If

      Dim options As ShellNative.FILEOPENDIALOGOPTIONS
      dialog.GetOptions(options)

      ' Adds to the dialog's existing options. FORCEFILESYSTEM limits picks to file system items,
      ' so their FILESYSPATH names can be read.
      options = options Or ShellNative.FILEOPENDIALOGOPTIONS.PICKFOLDERS Or ShellNative.FILEOPENDIALOGOPTIONS.FORCEFILESYSTEM
      If allowMultiSelect = False Then
        dialog.SetOptions(options)
      Else
        dialog.SetOptions(options Or ShellNative.FILEOPENDIALOGOPTIONS.ALLOWMULTISELECT)
      End If


      Dim hr As Integer = dialog.Show(ownerHandle)
      ' This HRESULT is reported as Cancel, and any other failure as Abort.
      If hr = &H800704C7 Then
        Return DialogResult.Cancel
      ElseIf hr <> HResult.Ok Then
        Return DialogResult.Abort
      End If ' End If

      If allowMultiSelect = False Then
        dialog.GetResult(shell)
        Dim result As String = String.Empty
        Call shell.GetDisplayName(RENLAVO.Utilities.Shell.SIGDN.FILESYSPATH, result)

        SelectedPath = result
      Else
        Dim items As IShellItemArray = Nothing
        Call dialog.GetResults(items)
        Dim itemCount As UInteger = 0
        Call items.GetCount(itemCount)

        For i As UInteger = 0 To itemCount - 1 Step 1
          Dim item As IShellItem = Nothing

          ' Items whose lookup fails are skipped, so the list can end up shorter than itemCount.
          If items.GetItemAt(i, item) = HResult.Ok Then
            Dim result As String = String.Empty
            Call item.GetDisplayName(RENLAVO.Utilities.Shell.SIGDN.FILESYSPATH, result)

            readMultiSelectPath.Add(result)
          End If ' End If
        Next
      End If ' End If

      Return DialogResult.OK
    Finally
      ' Runs on every return path, including the Cancel and Abort returns.
      Call Marshal.ReleaseComObject(dialog)
    End Try
  End Function 'ShowDialog

  Public Shared Function IsSupportedPlatform() As Boolean
    'Older Windows (prior to Vista) do not support the new dialog
    Return (Environment.OSVersion.Version.Major >= 6)
  End Function

#End Region

#Region "Windows API Declarations"

  <DllImport("user32.dll")>
  Private Shared Function GetActiveWindow() As IntPtr
  End Function ' GetActiveWindow

#End Region

#Region "IDisposable"

  ''' <summary>
  ''' Only sets a flag, since the class holds nothing to release between calls.
  ''' </summary>
  Protected Overridable Sub Dispose(disposing As Boolean)
    isDisposed = True
  End Sub ' Dispose

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub ' Dispose

#End Region

End Class ' FolderBrowserNative

''' <summary>
''' The shell's file open dialog, created through COM by its class ID.
''' </summary>
<ComImport(), Guid("DC1C5A9C-E88A-4DDE-A5A1-60F82A20AEF7")>
Friend Class FileOpenDialogRcw
End Class

End Namespace
