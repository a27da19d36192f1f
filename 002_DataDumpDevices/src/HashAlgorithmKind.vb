''' <summary>
''' Hash algorithm choices, with None as the zero default.
''' </summary>
Friend Enum HashAlgorithmKind As Integer
    None = 0
    MD5 = 1
    SHA1 = 2
    SHA256 = 3
    SHA512 = 4
End Enum
