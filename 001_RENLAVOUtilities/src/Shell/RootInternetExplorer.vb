Namespace Shell
    ''' <summary>
    ''' Builds a URL path from an item list under the browser root.
    ''' </summary>
    Public Class RootInternetExplorer
        Implements IShellItem
        Private ReadOnly _rootFolder As ItemRootFolder
        Private _codepage As Int32
        Private _flag As Byte
        Private _fullPath As String = String.Empty

        Public Sub New(ByVal rootFolder As ItemRootFolder)
            _rootFolder = rootFolder
        End Sub

        Public ReadOnly Property CodePage As Int32
            Get
                Return _codepage
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IShellItem.DisplayName
            Get
                Return StringConstants.RootInternetExplorer
            End Get
        End Property

        Public ReadOnly Property Flag As Byte
            Get
                Return _flag
            End Get
        End Property

        Public ReadOnly Property FullPath As String Implements IShellItem.FullPath
            Get
                Return _fullPath
            End Get
        End Property

        Public Sub ProcessItemIdList(ByVal shellItems As List(Of ItemID)) Implements IShellItem.ProcessItemIdList
            For Each id In shellItems
                Dim type = id.Type
                ' Root registry items carry no URL data and are skipped. Types other than
                ' InternetSite are ignored.
                If type = ItemIDType.RootRegItem Then
                    Continue For
                ElseIf type = ItemIDType.InternetSite Then
                    ProcessItemInternetSite(id)
                End If
            Next
        End Sub

        Private Sub ProcessItemInternetSite(item As ItemID)
            ' A failed parse is swallowed and leaves the previous values in place.
            Try
                Dim uriItem As New ItemUri(_rootFolder)
                uriItem.ReadFrom(item.Data)
                _codepage = uriItem.CodePage
                _flag = uriItem.Flag
                ' Each site item replaces the earlier values rather than appending, so the last
                ' readable one wins. The fragment is joined with no separator.
                _fullPath = uriItem.Url & uriItem.Fragment
            Catch
            End Try
        End Sub

    End Class
End Namespace
