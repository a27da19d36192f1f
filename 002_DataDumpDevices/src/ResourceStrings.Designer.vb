Option Strict On
Option Explicit On

Imports System

'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend NotInheritable Class ResourceStrings

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared Function GetResourceManager() As Global.System.Resources.ResourceManager
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(StringDecoder.Decode(1691294788), GetType(ResourceStrings).Assembly)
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
        Return GetResourceManager().GetString(StringDecoder.Decode(1691302348), resourceCulture)
    End Function

    Friend Shared Function GetResourceString02() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294801), resourceCulture)
    End Function

    Friend Shared Function GetResourceString03() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294829), resourceCulture)
    End Function

    Friend Shared Function GetResourceString04() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294845), resourceCulture)
    End Function

    Friend Shared Function GetResourceString05() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295131), resourceCulture)
    End Function

    Friend Shared Function GetResourceString06() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691302738), resourceCulture)
    End Function

    Friend Shared Function GetResourceString07() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295147), resourceCulture)
    End Function

    Friend Shared Function GetResourceString08() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295140), resourceCulture)
    End Function

    Friend Shared Function GetResourceString09() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295157), resourceCulture)
    End Function

    Friend Shared Function GetResourceString10() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295196), resourceCulture)
    End Function

    Friend Shared Function GetResourceString11() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691301935), resourceCulture)
    End Function

    Friend Shared Function GetResourceString12() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295228), resourceCulture)
    End Function

    Friend Shared Function GetResourceString13() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295004), resourceCulture)
    End Function

    Friend Shared Function GetResourceString14() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295027), resourceCulture)
    End Function

    Friend Shared Function GetResourceString15() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295053), resourceCulture)
    End Function

    Friend Shared Function GetResourceString16() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295044), resourceCulture)
    End Function

    Friend Shared Function GetResourceString17() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295062), resourceCulture)
    End Function

    Friend Shared Function GetResourceString18() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691295098), resourceCulture)
    End Function

    Friend Shared Function GetResourceString19() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294349), resourceCulture)
    End Function

    Friend Shared Function GetResourceString20() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294355), resourceCulture)
    End Function

    Friend Shared Function GetResourceString21() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294375), resourceCulture)
    End Function

    Friend Shared Function GetResourceString22() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294406), resourceCulture)
    End Function

    Friend Shared Function GetResourceString23() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294446), resourceCulture)
    End Function

    Friend Shared Function GetResourceString24() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294452), resourceCulture)
    End Function

    Friend Shared Function GetResourceString25() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294231), resourceCulture)
    End Function

    Friend Shared Function GetResourceString26() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294258), resourceCulture)
    End Function

    Friend Shared Function GetResourceString27() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294290), resourceCulture)
    End Function

    Friend Shared Function GetResourceString28() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294327), resourceCulture)
    End Function

    Friend Shared Function GetResourceString29() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294608), resourceCulture)
    End Function

    Friend Shared Function GetResourceString30() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294643), resourceCulture)
    End Function

    Friend Shared Function GetResourceString31() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294682), resourceCulture)
    End Function

    Friend Shared Function GetResourceString32() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294689), resourceCulture)
    End Function

    Friend Shared Function GetResourceString33() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294464), resourceCulture)
    End Function

    Friend Shared Function GetResourceString34() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294503), resourceCulture)
    End Function

    Friend Shared Function GetResourceString35() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294534), resourceCulture)
    End Function

    Friend Shared Function GetResourceString36() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294568), resourceCulture)
    End Function

    Friend Shared Function GetResourceString37() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691302790), resourceCulture)
    End Function

    Friend Shared Function GetResourceString38() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294586), resourceCulture)
    End Function

    Friend Shared Function GetResourceString39() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293827), resourceCulture)
    End Function

    Friend Shared Function GetResourceString40() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293868), resourceCulture)
    End Function

    Friend Shared Function GetResourceString41() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293875), resourceCulture)
    End Function

    Friend Shared Function GetResourceString42() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293888), resourceCulture)
    End Function

    Friend Shared Function GetResourceString43() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293911), resourceCulture)
    End Function

    Friend Shared Function GetResourceString44() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293949), resourceCulture)
    End Function

    Friend Shared Function GetResourceString45() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293708), resourceCulture)
    End Function

    Friend Shared Function GetResourceString46() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293725), resourceCulture)
    End Function

    Friend Shared Function GetResourceString47() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293752), resourceCulture)
    End Function

    Friend Shared Function GetResourceString48() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293787), resourceCulture)
    End Function

    Friend Shared Function GetResourceString49() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293798), resourceCulture)
    End Function

    Friend Shared Function GetResourceString50() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691293810), resourceCulture)
    End Function

    Friend Shared Function GetResourceString51() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294092), resourceCulture)
    End Function

    Friend Shared Function GetResourceString52() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294138), resourceCulture)
    End Function

    Friend Shared Function GetResourceString53() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294154), resourceCulture)
    End Function

    Friend Shared Function GetResourceString54() As String
        Return GetResourceManager().GetString(StringDecoder.Decode(1691294148), resourceCulture)
    End Function
End Class
