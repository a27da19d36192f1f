'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class MessageResources2

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DD.Internal.Jobs.Data.Delete.Resources", GetType(MessageResources2).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Shared Function GetCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Shared Sub SetCulture(value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function GetMessage1() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage2() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage3() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage4() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage5() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage6() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage7() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage8() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage9() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage10() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage11() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage12() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage13() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage14() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage15() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage16() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage17() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage18() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage19() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage20() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage21() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage22() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage23() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage24() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage25() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage26() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage27() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage28() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage29() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage30() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage31() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage32() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage33() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage34() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage35() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage36() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage37() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage38() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage39() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage40() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage41() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage42() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage43() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage44() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage45() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage46() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage47() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage48() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage49() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage50() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage51() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage52() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage53() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetMessage54() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

End Class
