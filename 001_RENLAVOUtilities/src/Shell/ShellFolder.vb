' Maps a fixed set of Windows shell folder GUIDs to readable names. Each public shared Guid field
' carries a DisplayName attribute. Before the type is first used, the shared constructor uses
' reflection to copy every such field's value and name into one dictionary. Folders exposes that
' dictionary, and GetDisplayName looks a GUID up in it, falling back to the GUID's own text when
' the GUID is unknown.
Imports System.Reflection
Imports RENLAVO.Utilities.Attributes
Namespace Shell
''' <summary>
''' Only shared members are declared, so instances hold no state and all lookups go through the one
''' shared dictionary.
''' </summary>
Public NotInheritable Class ShellFolder
    ''' <summary>
    ''' Any public shared Guid field added here is registered automatically. It must carry a
    ''' DisplayName attribute and use a GUID no other field uses, or the shared constructor fails.
    ''' </summary>
    <DisplayName("Administrative Tools")>
    Public Shared CLSIDAdministrativeTools As New Guid("{D20EA4E1-3957-11d2-A40B-0C5020524153}")

    <DisplayName("Acrobat Reader")>
    Public Shared CLSIDAdobeAcrobatReader As New Guid("{27CF5A52-43B4-407A-88A0-AEB743554CEB}")

    <DisplayName("Apple Software Update")>
    Public Shared CLSIDAppleSoftwareUpdate As New Guid("{7B81BE6A-CE2B-4676-A29E-EB907A5126C5}")

    <DisplayName("Briefcase")>
    Public Shared CLSIDBriefcase As New Guid("{85BBD920-42A0-1069-A2E4-08002B30309D}")

    <DisplayName("Control Panel")>
    Public Shared CLSIDControlPanel As New Guid("{5399E694-6CE5-4D6C-8FCE-1D8870FDCBA0}")

    <DisplayName("Control Panel All Tasks")>
    Public Shared CLSIDControlPanelAllTasks As New Guid("{ED7BA470-8E54-465E-825C-99712043E01C}")

    <DisplayName("Control Panel Category View")>
    Public Shared CLSIDControlPanelCategoryView As New Guid("{26EE0668-A00A-44D7-9371-BEB064C98683}")

    <DisplayName("Control Panel Icons View")>
    Public Shared CLSIDControlPanelIconsView As New Guid("{21EC2020-3AEA-1069-A2DD-08002B30309D}")

    <DisplayName("Dial up Networking")>
    Public Shared CLSIDDialUpNetworking As New Guid("{992CFFA0-F557-101A-88EC-00DD010CCC48}")

    <DisplayName("Fonts")>
    Public Shared CLSIDFonts As New Guid("{BD84B380-8CA2-1069-AB1D-08000948F534}")

    ''' <summary>
    ''' Letter case in these GUID literals does not matter, because they parse to the same Guid
    ''' value and lookups compare values, not text.
    ''' </summary>
    <DisplayName("Game Explorer")>
    Public Shared CLSIDGamesExplorer As New Guid("{ED228FDF-9EA8-4870-83b1-96b02CFE0D52}")

    <DisplayName("Help and Support")>
    Public Shared CLSIDHelpAndSupport As New Guid("{2559a1f1-21d7-11d4-bdaf-00c04f60b9f0}")

    <DisplayName("Internet Explorer")>
    Public Shared CLSIDInternetExplorer As New Guid("{2559a1f2-21d7-11d4-bdaf-00c04f60b9f0}")

    <DisplayName("Inbox")>
    Public Shared CLSIDInbox As New Guid("{00020D75-0000-0000-C000-000000000046}")

    <DisplayName("Libraries")>
    Public Shared CLSIDLibraries As New Guid("{d0384e7d-bac3-4797-8f14-cba229b392b5}")

    <DisplayName("Microsoft Network")>
    Public Shared CLSIDMicrosoftNetwork As New Guid("{00028B00-0000-0000-C000-000000000046}")

    <DisplayName("Microsoft Office Professional")>
    Public Shared CLSIDMicrosoftOfficeProfessional2003 As New Guid("{00270392-edef-11d4-a007-0050da16d411}")

    <DisplayName("My Computer")>
    Public Shared CLSIDMyComputer As New Guid("{20D04FE0-3AEA-1069-A2D8-08002B30309D}")

    <DisplayName("My Documents")>
    Public Shared CLSIDMyDocuments As New Guid("{450D8FBA-AD25-11D0-98A8-0800361B1103}")

    <DisplayName("My Network Places")>
    Public Shared CLSIDMyNetworkPlaces As New Guid("{208D2C60-3AEA-1069-A2D7-08002B30309D}")

    <DisplayName("Network")>
    Public Shared CLSIDNetworkComputersAndDevices As New Guid("{F02C1A0D-BE21-4350-88B0-7367FC96EF3C}")

    <DisplayName("Network Computers")>
    Public Shared CLSIDNEtworkComputers As New Guid("{F4D76065-0B1C-4B35-B534-112B3D28D6C2}")

    <DisplayName("Network Connections")>
    Public Shared CLSIDNetworkConnections As New Guid("{992CFFA1-F557-101A-88EC-00DD010CCC48}")

    <DisplayName("Printers and Faxes")>
    Public Shared CLSIDPrintersAndFaxes As New Guid("{2227A280-3AEA-1069-A2DE-08002B30309D}")

    <DisplayName("Programs")>
    Public Shared CLSIDProgramsFolder As New Guid("{247F21B0-5096-11D1-903F-0000C0B03561}")

    <DisplayName("Public")>
    Public Shared CLSIDPublicFolder As New Guid("{E17C2660-396E-4046-B2F3-31D2CBD2A3C6}")

    <DisplayName("Recent Places")>
    Public Shared CLSIDRecentPlaces As New Guid("{22877A6D-37A1-461A-91B0-DBDA5AAEBC99}")

    <DisplayName("Recycle Bin")>
    Public Shared CLSIDRecycleBin As New Guid("{645FF040-5081-101B-9F08-00AA002F954E}")

    <DisplayName("Remote App and Desktop Connections")>
    Public Shared CLSIDRemoteAppAndDesktopConnections As New Guid("{241D7AC7-4ABE-4CD5-96F9-29C75FDEB5BA}")

    <DisplayName("Run")>
    Public Shared CLSIDRun As New Guid("{2559a1f3-21d7-11d4-bdaf-00c04f60b9f0}")

    <DisplayName("Scanners and Cameras")>
    Public Shared CLSIDScannersandCameras As New Guid("{E211B736-43FD-11D1-9EFB-0000F8757FCD}")

    <DisplayName("Scheduled Tasks")>
    Public Shared CLSIDScheduledTasks As New Guid("{D6277990-4C6A-11CF-8D87-00AA0060F5BF}")

    <DisplayName("Search")>
    Public Shared CLSIDSearch As New Guid("{A2A9545D-A0C2-42B4-9708-A0B2BADD77C8}")

    <DisplayName("Show Desktop")>
    Public Shared CLSIDShowDesktop As New Guid("{3080F90D-D7AD-11D9-BD98-0000947B0257}")

    <DisplayName("Start Menu")>
    Public Shared CLSIDStartMenu As New Guid("{2559a1f5-21d7-11d4-bdaf-00c04f60b9f0}")

    <DisplayName("Temporary Internet Files")>
    Public Shared CLSIDTemporaryInternetFiles As New Guid("{7BD29E00-76C1-11CF-9DD0-00A0C9034933}")

    <DisplayName("Internet")>
    Public Shared CLSIDTheInternet As New Guid("{2559a1f4-21d7-11d4-bdaf-00c04f60b9f0}")

    <DisplayName("History")>
    Public Shared CLSIDUrlHistoryFolder As New Guid("{FF393560-C2A7-11CF-BFF4-444553540000}")

    <DisplayName("User Files")>
    Public Shared CLSIDUsersFiles As New Guid("{59031a47-3f72-44a7-89c5-5595fe6b30ee}")

    <DisplayName("Web Folders")>
    Public Shared CLSIDWebFolders As New Guid("{BDEADF00-C265-11d0-BCED-00A0C90AB50F}")

    <DisplayName("Windows Switcher")>
    Public Shared CLSIDWindowsSwitcher As New Guid("{00021400-0000-0000-C000-000000000046}")

    ''' <summary>
    ''' Filled once by the shared constructor and never changed by this class; keyed by GUID value
    ''' and holding the DisplayName text.
    ''' </summary>
    Private Shared ReadOnly _folderNames As Generic.Dictionary(Of Guid, String)

    ''' <summary>
    ''' VB runs the shared field initializers before this body, so every Guid field already holds
    ''' its value when reflection reads it below.
    ''' </summary>
    Shared Sub New()
        _folderNames = New Generic.Dictionary(Of Guid, String)

        ' Use reflection to generate the dictionary.
        Dim fields As FieldInfo() = GetType(ShellFolder).GetFields(BindingFlags.Static Or
                                                                   BindingFlags.Public)
        For Each field In fields
            ' Only Guid-typed fields are taken; a public shared field of any other type is passed
            ' over.
            If field.FieldType Is GetType(Guid) Then
                ' GetValue(Nothing) reads a shared field at the moment the type initializes, so
                ' assigning a field a new value later does not change the dictionary.
                Dim id As Guid = CType(field.GetValue(Nothing),
                                       Guid)
                Dim displayNameAttribute As DisplayNameAttribute

                ' GetCustomAttribute returns Nothing when the attribute is absent, and the Name
                ' access below would then throw and fail type initialization.
                displayNameAttribute = CType(field.GetCustomAttribute(GetType(DisplayNameAttribute)),
                                             DisplayNameAttribute)

                ' Add throws on a duplicate key, so two fields with the same GUID stop the type
                ' from initializing rather than keeping one of the names.
                _folderNames.Add(id,
                                 displayNameAttribute.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the shared dictionary itself, not a copy, so entries a caller adds or removes change
    ''' what GetDisplayName returns for every caller.
    ''' </summary>
    Public Shared ReadOnly Property Folders As Generic.Dictionary(Of Guid, String)
        Get
            Return ShellFolder._folderNames
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing: a known GUID yields its display name, and an unknown one yields its
    ''' text form.
    ''' </summary>
    Public Shared Function GetDisplayName(folderId As Guid) As String
        ' Look up the name of the shell folder; if it isn't found, then display the GUID, instead.

        Dim s As String = String.Empty

        If Not ShellFolder._folderNames.TryGetValue(folderId,
                                                    s) Then
            ' Formatting with "{0}" uses Guid.ToString(), which gives 32 lowercase hex digits in
            ' hyphenated groups, without braces.
            Return String.Format("{0}",
                                 folderId)
        Else
            Return s
        End If
    End Function
End Class
End Namespace
