' Encrypts and decrypts whole byte arrays in memory by running them through a CryptoStream built
' on the AES provider's encryptor or decryptor. Both directions use the provider's key, IV and
' padding settings, so bytes are recovered only by a decryptor configured like the encryptor.
' Dispose releases the provider and the key-derivation object once.
Imports System.IO
Imports System.Security.Cryptography

Namespace Cryptography
Public Class AesCrypto
    Implements IDisposable
    Private ReadOnly aesProvider As AesCryptoServiceProvider

    Private ReadOnly deriveBytes As Rfc2898DeriveBytes

    Private ReadOnly saltBytes As Byte()

    Private disposed As Boolean

    '# ENCRYPT
    Public Function EncryptBytes(ByVal buffer As Byte()) As Byte()
        Using stream As New MemoryStream(), encryptor = aesProvider.CreateEncryptor(),
              Crypt As New CryptoStream(stream, encryptor, CryptoStreamMode.Write)
            Try
                Crypt.Write(buffer, 0, buffer.Length)
                ' Writes the final padded block now, because ToArray below runs before Crypt is
                ' disposed and would otherwise miss the last block.
                Crypt.FlushFinalBlock()
            Catch ex As CryptographicException

                Throw

            End Try

            Return stream.ToArray()
        End Using
    End Function

    Public Function DecryptBytes(ByVal buffer As Byte()) As Byte()
        Using stream = New MemoryStream(buffer)
            Using crypt As New CryptoStream(stream, aesProvider.CreateDecryptor(), CryptoStreamMode.Read)
                Dim result As Byte()
                Try
                    ' Read to the end, so the result has the plaintext's length, without the padding.
                    result = Extensions.StreamExtension.ToArray(crypt)
                Catch ex As CryptographicException

                    Throw

                End Try

                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Repeated calls release nothing twice, and the flag is set even when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                If aesProvider IsNot Nothing Then
                    aesProvider.Dispose()
                End If

                If deriveBytes IsNot Nothing Then
                    deriveBytes.Dispose()
                End If
            End If
        End If

        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
