Option Strict On
Option Explicit On

Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption for DateTokenCodec: AES keyed by the MD5 digest of a password. The random
''' IV is written in front of the cipher text, and a wrong key fails on the padding or the reader.
''' </summary>
Friend Class CryptoHelper

    Friend Shared Function MD5StringToBin(ByVal password As String) As Byte()
        Using md5hash As MD5 = MD5.Create()
            Return md5hash.ComputeHash(Encoding.UTF8.GetBytes(password))
        End Using
    End Function

    Friend Shared Function EncryptBytes(ByVal data As Byte(), ByVal key As Byte()) As Byte()
        Using cipher As Aes = Aes.Create()
            cipher.Key = key
            cipher.GenerateIV()
            Dim encrypted As Byte() = cipher.CreateEncryptor().TransformFinalBlock(data, 0, data.Length)
            Dim result(cipher.IV.Length + encrypted.Length - 1) As Byte
            cipher.IV.CopyTo(result, 0)
            encrypted.CopyTo(result, cipher.IV.Length)
            Return result
        End Using
    End Function

    Friend Shared Function DecryptBytes(ByVal data As Byte(), ByVal key As Byte()) As Byte()
        Using cipher As Aes = Aes.Create()
            Dim iv(cipher.BlockSize \ 8 - 1) As Byte
            Array.Copy(data, iv, iv.Length)
            cipher.Key = key
            cipher.IV = iv
            Return cipher.CreateDecryptor().TransformFinalBlock(data, iv.Length, data.Length - iv.Length)
        End Using
    End Function

End Class
