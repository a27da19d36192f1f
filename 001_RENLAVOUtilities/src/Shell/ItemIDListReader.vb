' Extracts access, creation and modification times, attributes, path and network details from an
' ID list by choosing a root handler from the class ID of the list's first item. Each handler
' processes the whole list, and its results are copied into this reader's fields, which the
' read-only properties expose.
Namespace Shell
Public Class ItemIDListReader
    Private _itemRootFolder As ItemRootFolder
    Private _accessed As DateTime
    Private _attributes As IO.FileAttributes
    Private _clsid As Guid
    Private _codePage As Integer
    Private _created As DateTime
    ''' <summary>
    ''' String fields start empty, so an unrecognised root class ID leaves them as String.Empty
    ''' rather than Nothing; dates and numbers keep their defaults.
    ''' </summary>
    Private _description As String = String.Empty
    Private _folderId As Byte
    Private _fullPath As String = String.Empty
    Private _lastModified As DateTime
    Private _networkType As String = String.Empty

    Public ReadOnly Property Accessed As DateTime
        Get
            Return _accessed
        End Get
    End Property

    Public ReadOnly Property Attributes As IO.FileAttributes
        Get
            Return _attributes
        End Get
    End Property

    Public ReadOnly Property ClsId As Guid
        Get
            Return _clsid
        End Get
    End Property

    Public ReadOnly Property CodePage As Integer
        Get
            Return _codePage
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

    Public ReadOnly Property FolderId As Byte
        Get
            Return _folderId
        End Get
    End Property

    Public ReadOnly Property FullPath As String
        Get
            Return _fullPath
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

    Public Sub ReadFromIDList(idList As List(Of ItemID))

        ' First throws on an empty list, so at least one item is required.
        _itemRootFolder = New ItemRootFolder(idList.First())
        _clsid = _itemRootFolder.ClsId
        _folderId = _itemRootFolder.FolderId

        ' The case depends only on the root class ID, so every pass takes the same branch and
        ' rebuilds the handler from the full list; the fields end with the last pass's values.
        For Each item In idList

            Select Case _clsid

                Case ShellFolder.CLSIDNetworkComputersAndDevices

                    Dim nr As New RootNetworkComputersAndDevices(_itemRootFolder)

                    nr.ProcessItemIdList(idList)

                    _accessed = nr.Accessed
                    _attributes = nr.Attributes
                    _created = nr.Created
                    _description = nr.Description
                    _fullPath = nr.FullPath
                    _lastModified = nr.LastModified
                    _networkType = nr.NetworkType

                ' Unlike the network branch, this one leaves description and network type
                ' untouched.
                Case ShellFolder.CLSIDMyComputer

                    Dim mc As New RootMyComputer(_itemRootFolder)

                    mc.ProcessItemIdList(idList)

                    _accessed = mc.Accessed
                    _attributes = mc.Attributes
                    _created = mc.Created
                    _fullPath = mc.FullPath
                    _lastModified = mc.LastModified

                ' Only code page and full path are set for this root; dates and attributes keep
                ' their defaults.
                Case ShellFolder.CLSIDInternetExplorer

                    Dim ie As New RootInternetExplorer(_itemRootFolder)

                    ie.ProcessItemIdList(idList)

                    _codePage = ie.CodePage
                    _fullPath = ie.FullPath

            End Select

        Next

    End Sub

End Class
End Namespace
