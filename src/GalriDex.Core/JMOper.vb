Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Symmetric string encryption pair. Both methods derive the same 16-byte key from the MD5 hash of
''' the key string's UTF-16 bytes, and both run Rijndael in ECB mode with ANSI X9.23 padding. A
''' value therefore round-trips only when both sides use the same key string, and the ciphertext is
''' passed around as Base64 text.
''' </summary>
Public Class JMOper
#Region "    三  重"
    Public Shared Function decrypt(cipherText As String, key As String) As String
        Dim RijndaelCipher As New RijndaelManaged()
        Dim plainText As Byte(), iv As Byte()
        Dim cipherData As Byte(), keyData As Byte()

        Dim md5Hash = New MD5CryptoServiceProvider
        cipherData = Convert.FromBase64String(cipherText)

        ' MD5 always yields 16 bytes, so a key string of any length becomes a 128-bit key.
        keyData = md5Hash.ComputeHash(Encoding.Unicode.GetBytes(key))
        iv = md5Hash.ComputeHash(Encoding.Unicode.GetBytes("!Print#Client!"))

        RijndaelCipher.Mode = CipherMode.ECB   ' hard-代替掉默认  CipherMode.CBC 
        RijndaelCipher.Padding = PaddingMode.ANSIX923
        Dim decryptor = RijndaelCipher.CreateDecryptor(keyData, iv)
        plainText = decryptor.TransformFinalBlock(cipherData, 0, cipherData.Length)
        Return Encoding.Unicode.GetString(plainText)
    End Function
    Public Shared Function encrypt(plainText As String, key As String) As String
        Dim RijndaelCipher As New RijndaelManaged()
        Dim iv As Byte()
        Dim cipherData As Byte(), keyData As Byte()
        Dim plainData As Byte()
        Dim md5Hash = New MD5CryptoServiceProvider
        keyData = md5Hash.ComputeHash(Encoding.Unicode.GetBytes(key))
        iv = md5Hash.ComputeHash(Encoding.Unicode.GetBytes("!Print#Client!"))
        ' Binary IV
        RijndaelCipher.Mode = CipherMode.ECB   ' hard-代替掉默认  CipherMode.CBC 
        RijndaelCipher.Padding = PaddingMode.ANSIX923
        Dim encryptor = RijndaelCipher.CreateEncryptor(keyData, iv)
        ' ANSI X9.23 fills the last block with zeros and a final length byte. For example, "abc"
        ' is 6 UTF-16 bytes, which are padded to one 16-byte block, and Base64 turns that block
        ' into 24 characters.
        plainData = Encoding.Unicode.GetBytes(plainText)
        cipherData = encryptor.TransformFinalBlock(plainData, 0, plainData.Length)
        Return Convert.ToBase64String(cipherData)
    End Function
#End Region


End Class
