Imports System.IO
Imports System.Text

Namespace Shell
    ''' <summary>
    ''' Rebuilds a local path, plus the file's timestamps and attributes, from an item list under
    ''' the computer root.
    ''' </summary>
    Public Class RootMyComputer
        Implements IShellItem
        Private ReadOnly _rootFolder As ItemRootFolder
        Private ReadOnly _fullpath As StringBuilder = New StringBuilder()
        Private _accessed As DateTime
        Private _attributes As FileAttributes
        Private _created As DateTime
        Private _lastModified As DateTime

        Public Sub New(ByVal rootFolder As ItemRootFolder)
            _rootFolder = rootFolder
        End Sub

        Public ReadOnly Property Accessed As DateTime
            Get
                Return _accessed
            End Get
        End Property

        Public ReadOnly Property Attributes As FileAttributes
            Get
                Return _attributes
            End Get
        End Property

        Public ReadOnly Property Created As DateTime
            Get
                Return _created
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IShellItem.DisplayName
            Get
                Return StringConstants.RootMyComputer
            End Get
        End Property

        Public ReadOnly Property FullPath As String Implements IShellItem.FullPath
            Get
                Return _fullpath.ToString
            End Get
        End Property

        Public ReadOnly Property LastModified As DateTime
            Get
                Return _lastModified
            End Get
        End Property

        Public Sub ProcessItemIdList(ByVal shellItems As List(Of ItemID)) Implements IShellItem.ProcessItemIdList
            ' Items are appended in list order, so the list must run from volume to file. Calling
            ' this again appends onto the existing path.
            For Each id In shellItems
                Dim type = id.Type
                ' RootRegItem and any type not listed below are ignored.
                If type = ItemIDType.RootRegItem Then
                    Continue For
                Else
                    Select Case type
                        Case ItemIDType.ComputerMisc
                            ProcessItemComputerMisc(id)
                        Case ItemIDType.FsFile
                            ProcessItemFile(id)
                        Case ItemIDType.FsDirectory
                            ProcessItemDirectory(id)
                    End Select
                End If
            Next
        End Sub

        Private Sub ProcessItemComputerMisc(item As ItemID)
            ' Parse errors are swallowed, so a bad item just drops its component from the path.
            Try
                Dim componentItem As New ItemVolumeName(_rootFolder)
                componentItem.ReadFrom(item.Data)
                If Not String.IsNullOrEmpty(componentItem.Name) Then
                    ' Appended as read, with no separator. A volume name "C:\", directory "Users"
                    ' and file "a.txt" yield "C:\Users\a.txt".
                    _fullpath.Append(componentItem.Name)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub ProcessItemDirectory(item As ItemID)
            Try
                Dim componentItem As New ItemPathComponent(_rootFolder)
                componentItem.ReadFrom(item.Data)
                ' Directories with no long name are skipped. Each kept one gets a trailing
                ' separator.
                If Not String.IsNullOrEmpty(componentItem.LongName) Then
                    _fullpath.Append(componentItem.LongName)
                    _fullpath.Append(Path.DirectorySeparatorChar)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub ProcessItemFile(item As ItemID)
            Try
                Dim pathItem As New ItemPathComponent(_rootFolder)
                pathItem.ReadFrom(item.Data)
                ' The file name is appended even when empty. Times and attributes come only from
                ' file items, the last file wins, and with none they keep their defaults.
                _fullpath.Append(pathItem.LongName)
                _accessed = pathItem.Accessed
                _attributes = pathItem.Attributes
                _created = pathItem.Created
                _lastModified = pathItem.LastModified
            Catch
            End Try
        End Sub

    End Class
End Namespace
