Namespace Shell
''' <summary>
''' The display names of the root folders whose item ID lists are read.
''' </summary>
Friend NotInheritable Class StringConstants
    Friend Const RootInternetExplorer As String = "Internet Explorer"
    Friend Const RootMyComputer As String = "My Computer"
    Friend Const RootNetworkComputersAndDevices As String = "Network"
End Class
End Namespace
