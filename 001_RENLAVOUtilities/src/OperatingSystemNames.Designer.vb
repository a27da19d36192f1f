Imports RENLAVO.Utilities
Namespace Global

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend NotInheritable Class OperatingSystemNames

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(ResourceStrings.hb(1013803272), GetType(OperatingSystemNames).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Function

        Friend Shared Function GetCulture() As Global.System.Globalization.CultureInfo
            Return resourceCulture
        End Function

        Friend Shared Sub SetCulture(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Sub

        Friend Shared Function GetResourceString1() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803325), resourceCulture)
        End Function

        Friend Shared Function GetResourceString2() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803304), resourceCulture)
        End Function

        Friend Shared Function GetResourceString3() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803224), resourceCulture)
        End Function

        Friend Shared Function GetResourceString4() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803208), resourceCulture)
        End Function

        Friend Shared Function GetResourceString5() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803257), resourceCulture)
        End Function

        Friend Shared Function GetResourceString6() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803242), resourceCulture)
        End Function

        Friend Shared Function GetResourceString7() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803162), resourceCulture)
        End Function

        Friend Shared Function GetResourceString8() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803143), resourceCulture)
        End Function

        Friend Shared Function GetResourceString9() As String
            Return GetResourceManager().GetString(ResourceStrings.hb(1013803188), resourceCulture)
        End Function
    End Class
End Namespace
