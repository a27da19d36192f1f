'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class ResourceStrings3

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            resourceMan = New Global.System.Resources.ResourceManager(StringDecoder.Decode(1691295733), GetType(ResourceStrings3).Assembly)
        End If
        Return resourceMan
    End Function

    Friend Shared Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Shared Sub SetResourceCulture(ByVal value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function GetResourceText01() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301802), resourceCulture)
    End Function

    Friend Shared Function GetResourceText02() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301412), resourceCulture)
    End Function

    Friend Shared Function GetResourceText03() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295490), resourceCulture)
    End Function

    Friend Shared Function GetResourceText04() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295509), resourceCulture)
    End Function

    Friend Shared Function GetResourceText05() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295548), resourceCulture)
    End Function

    Friend Shared Function GetResourceText06() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301775), resourceCulture)
    End Function

    Friend Shared Function GetResourceText07() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301441), resourceCulture)
    End Function

    Friend Shared Function GetResourceText08() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301815), resourceCulture)
    End Function

    Friend Shared Function GetResourceText09() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295557), resourceCulture)
    End Function

    Friend Shared Function GetResourceText10() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295593), resourceCulture)
    End Function

    Friend Shared Function GetResourceText11() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301472), resourceCulture)
    End Function
End Class
