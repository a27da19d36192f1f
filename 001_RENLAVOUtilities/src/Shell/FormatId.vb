' Groups named Guid values as shared fields, each parsed from its string the first time the class
' is used. The fields are not ReadOnly, so any code can reassign one for the whole process.
' Several names hold the same value, so a Guid alone cannot tell which of those names was meant.
Namespace Shell
  Public NotInheritable Class FormatId
    ''' <summary>
    ''' AudioSummaryInformation, ImageSummaryInformation, VideoSummaryInformation and
    ''' MediaFileSummaryInformation share every group but the first: 64440490, 6444048F, 64440491
    ''' and 64440492.
    ''' </summary>
    Public Shared AudioSummaryInformation As Guid = New Guid("64440490-4C8B-11D1-8B70-080036B11A03")
    Public Shared Briefcase As Guid = New Guid("328B0346-7EAF-4BBE-A479-7CB88A095F5B")
    Public Shared CustomImageProperties As Guid = New Guid("31A52193-DA9A-448A-BEC8-FF78FCF2D547")
    Public Shared Device As Guid = New Guid("1B2CD3D5-4A74-48A5-B4EB-32AC9F354BE2")
    Public Shared DeviceInterface As Guid = New Guid("D54BD352-3DAC-4329-9FFE-F7EB34A8A2D6")
    ''' <summary>
    ''' Holds the same value as Volume; DiscardableInformation, Displaced and Misc differ only in
    ''' the last digit of the first group (35, 34 and 33).
    ''' </summary>
    Public Shared DiscardableInformation As Guid = New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871")
    Public Shared Displaced As Guid = New Guid("9B174B34-40FF-11D2-A27E-00C04FC30871")
    ''' <summary>
    ''' DocSummaryInformation and UserDefinedProperties differ only in the last digit of the first
    ''' group (D5CDD502 versus D5CDD505).
    ''' </summary>
    Public Shared DocSummaryInformation As Guid = New Guid("D5CDD502-2E9C-101B-9397-08002B2CF9AE")
    Public Shared DRM As Guid = New Guid("AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED")
    Public Shared FD As Guid = New Guid("493CF8F4-D072-4B0E-9712-46B0863D9000")
    Public Shared FeedFolder As Guid = New Guid("A6F7E2B7-81B3-4856-92C5-D7FCB5E7F73C")
    Public Shared ImageProperties As Guid = New Guid("14B81DA1-0135-4D31-96D9-6CBFC9671A99")
    Public Shared ImageSummaryInformation As Guid = New Guid("6444048F-4C8B-11D1-8B70-080036B11A03")
    Public Shared InternetSite As Guid = New Guid("000214A1-0000-0000-C000-000000000046")
    ''' <summary>
    ''' Intshcut, SummaryInformation and WebView are parsed from the same string, so an equality
    ''' check against any one of them matches all three.
    ''' </summary>
    Public Shared Intshcut As Guid = New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9")
    Public Shared LibraryProperties As Guid = New Guid("42AF1186-BE50-4EC2-A769-4A8164C1F709")
    Public Shared MachineInformation As Guid = New Guid("47C23A1B-C9B3-4B17-8FF0-138456632835")
    Public Shared MediaFileSummaryInformation As Guid = New Guid("64440492-4C8B-11D1-8B70-080036B11A03")
    Public Shared Misc As Guid = New Guid("9B174B33-40FF-11D2-A27E-00C04FC30871")
    Public Shared MUSIC As Guid = New Guid("56A3372E-CE9C-11D2-9F0E-006097C686F6")
    Public Shared Pairing As Guid = New Guid("E0B73754-8DB6-41E9-9472-A05B470680B0")
    Public Shared PNPX As Guid = New Guid("656A3BB3-ECC0-43FD-8477-4AE0404A96CD")
    Public Shared PNPXDynamicProperty As Guid = New Guid("7B9E38B0-A97C-46C3-B9DC-0335DC361EB2")
    Public Shared PrinterPropertyBag As Guid = New Guid("6853FB0A-68A0-40BC-A1AE-E7F9DA7BC5D8")
    Public Shared PropertyBag As Guid = New Guid("E0E260C1-AE92-4DE6-9F72-18579B6EB382")
    Public Shared Query As Guid = New Guid("42AEDC87-2188-41FD-B9A3-0C966FEABEC1")
    Public Shared Recovery As Guid = New Guid("2DBF43C1-8FE7-44BD-932E-928DAE5A4E39")
    Public Shared ShellDetails As Guid = New Guid("28636AA6-953D-11D2-B5D6-00C04FD918D0")
    Public Shared Storage As Guid = New Guid("B725F130-47EF-101A-A5F1-02608C9EEBAC")
    Public Shared SummaryInformation As Guid = New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9")
    Public Shared TabRoamingInformation As Guid = New Guid("C2102B8C-95AE-43FB-8108-10C02B302EF1")
    Public Shared UserDefinedProperties As Guid = New Guid("D5CDD505-2E9C-101B-9397-08002B2CF9AE")
    Public Shared VideoSummaryInformation As Guid = New Guid("64440491-4C8B-11D1-8B70-080036B11A03")
    ''' <summary>
    ''' Equal to DiscardableInformation, so a match on one is a match on the other.
    ''' </summary>
    Public Shared Volume As Guid = New Guid("9B174B35-40FF-11D2-A27E-00C04FC30871")
    Public Shared WebView As Guid = New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9")
    Public Shared WSD As Guid = New Guid("4C9F91CF-9D45-446F-95A2-7E91C4093C5F")
  End Class
End Namespace
