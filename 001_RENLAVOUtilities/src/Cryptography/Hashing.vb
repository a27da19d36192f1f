' Static helpers compute HMAC digests with SHA-512, SHA-384, SHA-256, SHA-1 or MD5, plus a plain
' SHA-1 hash. Each call creates and disposes its own hasher, so no state is shared between calls.
' Overloads that take a key use the caller's key, and those without one use a fixed key from
' HmacKeys.
Imports System.Security.Cryptography

Namespace Cryptography
Public Class Hashing

    ' 512 bits (8-bit bytes)  64 bytes *2  = 128 hex chars.
    Public Shared Function HMACSHA512(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
        ' A null key throws ArgumentNullException, and per HMAC, keys longer than the 128-byte
        ' SHA-512 block are hashed first.
        Using h As New HMACSHA512(key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    Public Shared Function HMACSHA512(ByVal buffer As Byte()) As Byte()
        ' Keyless overloads use fixed keys from HmacKeys, so results match only code using the
        ' same table.
        Using h As New HMACSHA512(HmacKeys.Sha512Key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    ''' <summary>
    ''' Returns 48 bytes, or 96 hex characters.
    ''' </summary>
    Public Shared Function HMACSHA384(ByVal buffer As Byte()) As Byte()
        Using h As New HMACSHA384(HmacKeys.Sha384Key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    Public Shared Function HMACSHA384(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
        Using h As New HMACSHA384(key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    ''' <summary>
    ''' Returns 32 bytes, while the SHA-1 and MD5 variants below return 20 and 16.
    ''' </summary>
    Public Shared Function HMACSHA256(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
        Using h As New HMACSHA256(key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    Public Shared Function HMACSHA1(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
        Using h As New HMACSHA1(key)
            Return h.ComputeHash(buffer)

        End Using

    End Function

    Public Shared Function HMACSHA1(ByVal buffer As Byte()) As Byte()
        Using h As New HMACSHA1(HmacKeys.Sha1Key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    Public Shared Function HMACMD5(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
        Using h As New HMACMD5(key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    Public Shared Function HMACMD5(ByVal buffer As Byte()) As Byte()
        Using h As New HMACMD5(HmacKeys.Md5Key)
            Return h.ComputeHash(buffer)

        End Using
    End Function

    ''' <summary>
    ''' Unkeyed, so the same input always gives the same 20 bytes with no secret involved.
    ''' </summary>
    Public Shared Function SHA1(ByVal buffer As Byte()) As Byte()
        Using sha As New SHA1CryptoServiceProvider()
            Return sha.ComputeHash(buffer)

        End Using
    End Function
End Class
End Namespace
