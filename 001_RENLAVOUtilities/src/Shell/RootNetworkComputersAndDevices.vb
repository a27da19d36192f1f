Imports System.IO
Imports System.Text
Namespace Shell
    ''' <summary>
    ''' Rebuilds a network path, plus share details and file timestamps, from an item list under the
    ''' network root.
    ''' </summary>
    Public Class RootNetworkComputersAndDevices
        Implements IShellItem
        Private ReadOnly _rootFolder As ItemRootFolder
        Private ReadOnly _fullpath As StringBuilder
        Private _accessed As DateTime
        Private _attributes As FileAttributes
        Private _created As DateTime
        Private _description As String = String.Empty
        Private _lastModified As DateTime
        Private _networkType As String = String.Empty

        Public Sub New(ByVal rootFolder As ItemRootFolder)
            _rootFolder = rootFolder
            Me._fullpath = New StringBuilder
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

        Public ReadOnly Property Description As String
            Get
                Return _description
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IShellItem.DisplayName
            Get
                Return StringConstants.RootNetworkComputersAndDevices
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

        Public ReadOnly Property NetworkType As String
            Get
                Return _networkType
            End Get
        End Property

        Public Sub ProcessItemIdList(ByVal shellItems As List(Of ItemID)) Implements IShellItem.ProcessItemIdList
            ' Items append in list order, and repeated calls add onto the same path.
            For Each id In shellItems
                ' Masking with &H7F clears bit 7, so a type byte of &HC3 matches the same case as
                ' &H43.
                Dim type = CType(id.Type And &H7F, ItemIDType)
                ' Values above 31 cover share, file and directory items. Lower values are checked
                ' only for VirtualItem.
                If type > 31 Then
                    Select Case type
                        Case ItemIDType.NetShare
                            ProcessItemNetworkShare(id)
                        Case ItemIDType.FsFile
                            ProcessItemFile(id)
                        Case ItemIDType.FsDirectory
                            ProcessItemDirectory(id)
                    End Select
                Else
                    Select Case type
                        Case ItemIDType.VirtualItem
                            ProcessVirtualItem(id)
                    End Select
                End If
            Next
        End Sub

        Private Sub ProcessVirtualItem(item As ItemID)
        End Sub

        Private Sub ProcessItemNetworkShare(item As ItemID)
            Try
                Dim networkShareItem As New ItemNetworkShare(_rootFolder)
                networkShareItem.ReadFrom(item.Data)
                ' A share name is followed by a separator. Type and description are taken even
                ' when the name is empty, and the last share wins.
                If Not String.IsNullOrEmpty(networkShareItem.Name) Then
                    _fullpath.Append(networkShareItem.Name)
                    _fullpath.Append(Path.DirectorySeparatorChar)
                End If
                _networkType = networkShareItem.NetworkType
                _description = networkShareItem.Description
            Catch
            End Try
        End Sub

        Private Sub ProcessItemDirectory(item As ItemID)
            Try
                Dim componentItem As New ItemPathComponent(_rootFolder)
                componentItem.ReadFrom(item.Data)
                ' Directories with no long name are skipped. Unreadable items are swallowed and
                ' drop out of the path.
                If Not String.IsNullOrEmpty(componentItem.LongName) Then
                    _fullpath.Append(componentItem.LongName)
                    _fullpath.Append(Path.DirectorySeparatorChar)
                End If
            Catch
            End Try
        End Sub

        Private Sub ProcessItemFile(item As ItemID)
            Try
                Dim pathItem As New ItemPathComponent(_rootFolder)
                pathItem.ReadFrom(item.Data)
                ' Appended with no separator. Times and attributes come only from file items, the
                ' last one wins, and without one they stay at their defaults.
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
