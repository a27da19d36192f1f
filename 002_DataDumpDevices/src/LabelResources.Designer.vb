Option Strict On
Option Explicit On


'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend NotInheritable Class LabelResources

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringDecoder.Decode(1691295615), GetType(LabelResources).Assembly)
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
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295604), resourceCulture)
    End Function

    Friend Shared Function GetResourceString02() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294855), resourceCulture)
    End Function

    Friend Shared Function GetResourceString03() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294866), resourceCulture)
    End Function

    Friend Shared Function GetResourceString04() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294892), resourceCulture)
    End Function

    Friend Shared Function GetResourceString05() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294911), resourceCulture)
    End Function

    Friend Shared Function GetResourceString06() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294922), resourceCulture)
    End Function

    Friend Shared Function GetResourceString07() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294917), resourceCulture)
    End Function

    Friend Shared Function GetResourceString08() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294928), resourceCulture)
    End Function

    Friend Shared Function GetResourceString09() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294947), resourceCulture)
    End Function

    Friend Shared Function GetResourceString10() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294974), resourceCulture)
    End Function

    Friend Shared Function GetResourceString11() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294729), resourceCulture)
    End Function

    Friend Shared Function GetResourceString12() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294724), resourceCulture)
    End Function

    Friend Shared Function GetResourceString13() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294740), resourceCulture)
    End Function
End Class
