''' <summary>
'''   A strongly-typed resource class, for looking up localized strings, etc.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute>
Friend NotInheritable Class UnitStrings
    ''' <summary>
    ''' Created on the first ResourceManagerInstance call and reused by every lookup afterwards.
    ''' </summary>
    Private Shared resourceMan As Global.System.Resources.ResourceManager

    ''' <summary>
    ''' Stays Nothing until SetCulture is called, and passing Nothing to GetString makes
    ''' ResourceManager fall back to the thread's current UI culture.
    ''' </summary>
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    '/// <summary>
    '/// Returns the cached ResourceManager instance used by this class.
    '/// </summary>
    Friend Shared Function ResourceManagerInstance() As Global.System.Resources.ResourceManager
        ' The manager is built only when none exists yet, so later calls return the same instance.
        If Object.ReferenceEquals(resourceMan, Nothing) Then
            ' The first argument is the resource base name the manager looks up, and the assembly
            ' argument makes it read resources embedded in the assembly that defines UnitStrings.
            resourceMan = New Global.System.Resources.ResourceManager(ResourceStrings.hb(1013804818),
                                        GetType(UnitStrings).Assembly)
        End If
        Return resourceMan
    End Function

    '/// <summary>
    '/// Overrides the current thread's CurrentUICulture property for all
    '/// resource lookups using this strongly typed resource class.
    '/// </summary>
    Friend Shared Function Culture() As Global.System.Globalization.CultureInfo
        Return resourceCulture
    End Function

    ''' <summary>
    ''' Changes the culture for every later LocalizedText call, since all of them pass
    ''' resourceCulture, and it leaves the thread's own cultures untouched.
    ''' </summary>
    Friend Shared Sub SetCulture(value As Global.System.Globalization.CultureInfo)
        resourceCulture = value
    End Sub

    Friend Shared Function LocalizedText01() As String
        ' Each LocalizedText getter works the same way: it fetches the shared manager, then looks
        ' up one key in the chosen culture, and GetString returns Nothing when the key is absent
        ' from every culture in the fallback chain.
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804807), resourceCulture)
    End Function

    Friend Shared Function LocalizedText02() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804861), resourceCulture)
    End Function

    Friend Shared Function LocalizedText03() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804850), resourceCulture)
    End Function

    Friend Shared Function LocalizedText04() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804832), resourceCulture)
    End Function

    Friend Shared Function LocalizedText05() As String
        ' Lookups are not cached here and each call goes back to the ResourceManager, so a
        ' SetCulture call in between changes the result.
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804749), resourceCulture)
    End Function

    Friend Shared Function LocalizedText06() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804792), resourceCulture)
    End Function

    Friend Shared Function LocalizedText07() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804771), resourceCulture)
    End Function

    Friend Shared Function LocalizedText08() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804692), resourceCulture)
    End Function

    Friend Shared Function LocalizedText09() As String
        ' When no resources exist for the requested culture, ResourceManager falls back through
        ' parent cultures to the neutral resources.
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804681), resourceCulture)
    End Function

    Friend Shared Function LocalizedText10() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804733), resourceCulture)
    End Function

    Friend Shared Function LocalizedText11() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804718), resourceCulture)
    End Function

    Friend Shared Function LocalizedText12() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804639), resourceCulture)
    End Function

    Friend Shared Function LocalizedText13() As String
        ' If the base name cannot be found in the assembly, GetString throws
        ' MissingManifestResourceException rather than returning Nothing.
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804626), resourceCulture)
    End Function

    Friend Shared Function LocalizedText14() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804612), resourceCulture)
    End Function

    Friend Shared Function LocalizedText15() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804661), resourceCulture)
    End Function

    Friend Shared Function LocalizedText16() As String
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804648), resourceCulture)
    End Function

    Friend Shared Function LocalizedText17() As String
        ' The last getter follows the same pattern, so adding a string means adding a resource
        ' entry and another getter of this shape.
        Return ResourceManagerInstance().GetString(ResourceStrings.hb(1013804570), resourceCulture)
    End Function
End Class
