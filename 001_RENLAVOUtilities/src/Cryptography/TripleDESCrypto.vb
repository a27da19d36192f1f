' Decrypts byte arrays with Triple DES in CBC mode, using a key and IV supplied at construction,
' and reads the whole decrypted stream into an array. Dispose clears the provider once.
Imports System.IO
Imports System.Security.Cryptography

Namespace Cryptography
Public Class TripleDESCrypto
    Implements IDisposable
    Private ReadOnly tripleDes As TripleDESCryptoServiceProvider

    Private disposed As Boolean

    ' Byte array to decrypt
    Public Function DecryptBytes(ByVal buffer As Byte()) As Byte()
        Using stream = New MemoryStream(buffer)
            ' Padding stays at the provider's default of PKCS7, so the ciphertext must use the
            ' same padding.
            Using crypt As New CryptoStream(stream, tripleDes.CreateDecryptor(), CryptoStreamMode.Read)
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
    ''' The provider throws a CryptographicException when these properties are set to a key other
    ''' than 16 or 24 bytes or an IV other than 8 bytes.
    ''' </summary>
    Sub New(ByVal key As Byte(), ByVal iv As Byte())
        tripleDes = New TripleDESCryptoServiceProvider()
        tripleDes.Mode = CipherMode.CBC
        tripleDes.Key = key
        tripleDes.IV = iv
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If (disposing AndAlso tripleDes IsNot Nothing) Then tripleDes.Clear()

        End If

        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
