'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend NotInheritable Class MessageResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringDecoder.Decode(1691290821), GetType(MessageResources).Assembly)
            resourceMan = temp
        End If
        Return resourceMan
    End Function

    '''<summary>
    '''  Returns the culture used for all resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Shared Function GetResourceCulture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Shared Sub SetResourceCulture(value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function GetResourceString01() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290834), resourceCulture)
    End Function

    Friend Shared Function GetResourceString02() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290861), resourceCulture)
    End Function

    Friend Shared Function GetResourceString03() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290873), resourceCulture)
    End Function

    Friend Shared Function GetResourceString04() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290870), resourceCulture)
    End Function

    Friend Shared Function GetResourceString05() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691299642), resourceCulture)
    End Function

    Friend Shared Function GetResourceString06() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290637), resourceCulture)
    End Function

    Friend Shared Function GetResourceString07() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290648), resourceCulture)
    End Function

    Friend Shared Function GetResourceString08() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691290644), resourceCulture)
    End Function

    Friend Shared Function GetResourceString09() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691302038), resourceCulture)
    End Function
End Class
