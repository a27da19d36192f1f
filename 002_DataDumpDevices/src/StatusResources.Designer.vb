'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class StatusResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("", GetType(StatusResources).Assembly)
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

    Friend Shared Function GetStatusText1() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText2() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText3() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText4() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText5() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText6() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText7() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText8() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText9() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText10() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText11() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText12() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText13() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText14() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText15() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText16() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText17() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText18() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText19() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText20() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

    Friend Shared Function GetStatusText21() As String
        Return GetResourceManager().GetString("", resourceCulture)
    End Function

End Class
