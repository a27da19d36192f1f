<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class LocalizedResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DD.Controls.BaseControls.Section", GetType(LocalizedResources).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    Friend Shared Function GetCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    Friend Shared Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function GetMessageText01() As String
        Return GetResourceManager().GetString("Section_Add", resourceCulture)
    End Function

    Friend Shared Function GetMessageText02() As String
        Return GetResourceManager().GetString("Section_Delete", resourceCulture)
    End Function

    Friend Shared Function GetMessageText03() As String
        Return GetResourceManager().GetString("Section_Save", resourceCulture)
    End Function

    Friend Shared Function GetMessageText04() As String
        Return GetResourceManager().GetString("Section_Open", resourceCulture)
    End Function

    Friend Shared Function GetMessageText05() As String
        Return GetResourceManager().GetString("Section_OpenFolder", resourceCulture)
    End Function

    Friend Shared Function GetMessageText06() As String
        Return GetResourceManager().GetString("Section_CopyPath", resourceCulture)
    End Function

    Friend Shared Function GetMessageText07() As String
        Return GetResourceManager().GetString("Section_Options", resourceCulture)
    End Function

    Friend Shared Function GetMessageText08() As String
        Return GetResourceManager().GetString("Section_NameCell", resourceCulture)
    End Function

    Friend Shared Function GetMessageText09() As String
        Return GetResourceManager().GetString("Section_DisplayName", resourceCulture)
    End Function

    Friend Shared Function GetMessageText10() As String
        Return GetResourceManager().GetString("Section_Visibility", resourceCulture)
    End Function

    Friend Shared Function GetMessageText11() As String
        Return GetResourceManager().GetString("Section_Format", resourceCulture)
    End Function

    Friend Shared Function GetMessageText12() As String
        Return GetResourceManager().GetString("Section_Extensions", resourceCulture)
    End Function

End Class
