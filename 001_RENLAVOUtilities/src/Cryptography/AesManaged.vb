' Holds one AES instance set to CBC with PKCS7 padding, a 32-byte key and a 16-byte IV, and uses
' it to encrypt or decrypt byte arrays and streams. Every method builds a fresh encryptor or
' decryptor from that instance, so each call starts from the constructor's IV. Decryption succeeds
' only with the same key and IV. Dispose releases the AES instance that all methods share.
Imports System.IO
Imports System.Security.Cryptography

Namespace Cryptography
    Public Class AesManaged
        Implements IDisposable
        Private ReadOnly aesAlgorithm As Aes

        Sub New(ByVal key As Byte(), ByVal iv As Byte())
            ' The length checks fix AES-256, since 32 bytes is 256 bits. Keys of 16 or 24 bytes
            ' are rejected here even though AES itself accepts them.
            If key Is Nothing OrElse key.Length <> 32 Then
                Throw New ArgumentException("Key must be 256 bits long.")
            End If

            If iv Is Nothing OrElse iv.Length <> 16 Then
                Throw New ArgumentException("Initializing vector must be 128 bits long.")
            End If

            aesAlgorithm = Aes.Create()
            aesAlgorithm.Key = key
            aesAlgorithm.IV = iv
            aesAlgorithm.Mode = CipherMode.CBC
            aesAlgorithm.Padding = PaddingMode.PKCS7
        End Sub

        Public Function Encrypt(ByVal data As Byte()) As Byte()
            If data Is Nothing OrElse data.Length = 0 Then Throw New ArgumentException("Data to encrypt cannot be null or empty.")

            Using encryptor As ICryptoTransform = aesAlgorithm.CreateEncryptor()

                Using memoryStream As New MemoryStream()

                    Using cryptoStream As New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
                        cryptoStream.Write(data, 0, data.Length)
                        cryptoStream.FlushFinalBlock()
                        ' PKCS7 always pads, so the output is the next multiple of 16 above the
                        ' input length: 20 bytes give 32, and 16 bytes also give 32.
                        Return memoryStream.ToArray()
                    End Using
                End Using
            End Using
        End Function

        Public Function Decrypt(ByVal encryptedData As Byte()) As Byte()
            If encryptedData Is Nothing OrElse encryptedData.Length = 0 Then Throw New ArgumentException("Data to decrypt cannot be null or empty.")

            Using decryptor As ICryptoTransform = aesAlgorithm.CreateDecryptor()

                Using memoryStream As New MemoryStream(encryptedData)

                    Using cryptoStream As New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
                        Using resultStream As New MemoryStream()
                            ' Reading through the decryptor strips the padding, and a wrong key, a
                            ' wrong IV or corrupted data typically surfaces here as a
                            ' CryptographicException.
                            cryptoStream.CopyTo(resultStream)
                            Return resultStream.ToArray()
                        End Using
                    End Using
                End Using
            End Using
        End Function

        Public Sub EncryptStream(ByVal inputStream As Stream, ByVal outputStream As Stream)
            If inputStream Is Nothing Then Throw New ArgumentNullException("inputStream")
            If outputStream Is Nothing Then Throw New ArgumentNullException("outputStream")

            Using encryptor As ICryptoTransform = aesAlgorithm.CreateEncryptor()

                ' Disposing this CryptoStream also closes outputStream, so the caller gets the
                ' output stream back closed.
                Using cryptoStream As New CryptoStream(outputStream, encryptor, CryptoStreamMode.Write)
                    inputStream.CopyTo(cryptoStream)
                    cryptoStream.FlushFinalBlock()
                End Using
            End Using
        End Sub

        Public Sub DecryptStream(ByVal inputStream As Stream, ByVal outputStream As Stream)
            If inputStream Is Nothing Then Throw New ArgumentNullException("inputStream")
            If outputStream Is Nothing Then Throw New ArgumentNullException("outputStream")

            Using decryptor As ICryptoTransform = aesAlgorithm.CreateDecryptor()

                ' As with encryption, disposing the CryptoStream closes inputStream, while
                ' outputStream stays open.
                Using cryptoStream As New CryptoStream(inputStream, decryptor, CryptoStreamMode.Read)
                    cryptoStream.CopyTo(outputStream)
                End Using
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            aesAlgorithm.Dispose()
        End Sub
    End Class
End Namespace
