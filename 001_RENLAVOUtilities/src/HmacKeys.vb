''' <summary>
''' Shared key byte arrays, one per hash; each stays Nothing until assigned.
''' </summary>
Friend NotInheritable Class HmacKeys
    Public Shared Sha512Key As Byte()
    Public Shared Sha384Key As Byte()
    Public Shared Sha1Key As Byte()
    Public Shared Md5Key As Byte()
End Class
