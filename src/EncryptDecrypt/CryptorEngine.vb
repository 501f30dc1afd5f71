Imports System.Security.Cryptography

Namespace EncryptDecrypt
    ''' <summary>
    ''' Symmetric (Triple DES) encryption with the key in the add-in's SecurityKey setting. With
    ''' useHashing the key is first hashed with MD5; the result is Base64 text.
    ''' </summary>
    Public Class CryptorEngine
        Public Function Encrypt(ByVal toEncrypt As String, ByVal useHashing As Boolean) As String
            Dim key As String = System.Configuration.ConfigurationManager.AppSettings("SecurityKey")
            Dim keyArray As Byte() = System.Text.Encoding.UTF8.GetBytes(key)
            If useHashing Then
                Using md5 As New MD5CryptoServiceProvider
                    keyArray = md5.ComputeHash(keyArray)
                End Using
            End If
            Dim toEncryptArray As Byte() = System.Text.Encoding.UTF8.GetBytes(toEncrypt)
            Using tdes As New TripleDESCryptoServiceProvider With {.Key = keyArray, .Mode = CipherMode.ECB, .Padding = PaddingMode.PKCS7}
                Dim resultArray As Byte() = tdes.CreateEncryptor().TransformFinalBlock(toEncryptArray, 0, toEncryptArray.Length)
                Return Convert.ToBase64String(resultArray)
            End Using
        End Function
    End Class
End Namespace
