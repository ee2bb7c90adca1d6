' Decrypts Base64 text with a Rijndael cipher built once from the caller's key and IV, and returns
' the plaintext decoded as UTF-8. The instance owns the cipher object and releases it in Dispose,
' so all decryption must happen before disposal.
Imports System.Security.Cryptography
Imports System.Text

Namespace Util

    Class EncryptionUtil
        Implements IDisposable

        Private ReadOnly Property EncryptionAlgorithm As RijndaelManaged

        Public Sub New(key As Byte(), iv As Byte())

            EncryptionAlgorithm = New RijndaelManaged()
            EncryptionAlgorithm.Key = key
            EncryptionAlgorithm.IV = iv
        End Sub

        Public Function DecryptText(encryptedText As String) As String
            Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedText)

            ' Each call creates a new decryptor, so every call starts from the stored IV. Input
            ' that is not valid Base64, or that has wrong padding, throws instead of returning
            ' text.
            Dim decryptedBytes() As Byte = EncryptionAlgorithm.CreateDecryptor().TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length)
            Dim decryptedText As String = Encoding.UTF8.GetString(decryptedBytes)

            Return decryptedText
        End Function

#Region "IDisposable Support"
        Private _disposedValue As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    EncryptionAlgorithm.Dispose()
                End If

                _disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
End Namespace
