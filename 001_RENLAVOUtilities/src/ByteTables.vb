Friend NotInheritable Class ByteTables
    ''' <summary>
    ''' These shared arrays have no initializer and stay Nothing until assigned.
    ''' </summary>
    Public Shared PrimaryBytes As Byte()
    Public Shared SecondaryBytes As Byte()
    Public Shared TertiaryBytes As Byte()
    Public Shared QuaternaryBytes As Byte()
End Class
