Imports System
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

Public Class Szyfrowanie
    ''' <summary>
    ''' Passphrase, salt, hash name and iteration count feed key derivation in both methods;
    ''' altering any of them leaves text encrypted earlier undecryptable.
    ''' </summary>
    Dim passPhrase As String = "PASSPHRASE_PLACEHOLDER"
    Dim saltValue As String = "SALT_PLACEHOLDER"
    Dim hashAlgorithm As String = "SHA1"
    Dim passwordIterations As Integer = 2
    ''' <summary>
    ''' Its ASCII bytes serve as the CBC IV and must number 16 to match Rijndael's default 128-bit
    ''' block.
    ''' </summary>
    Dim initVector As String = "IV_PLACEHOLDER16"
    Dim keySize As Integer = 256

    Public Function Encrypt(ByVal Tekst As String) As String
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        Dim plainTextBytes As Byte() = Encoding.UTF8.GetBytes(Tekst)
        Dim password As PasswordDeriveBytes = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        ' 256 / 8 gives 32, so a 32-byte key is derived; Decrypt repeats the same derivation to
        ' reach the identical key.
        Dim keyBytes As Byte() = password.GetBytes(keySize / 8)
        Dim aes As RijndaelManaged = New RijndaelManaged
        aes.Mode = CipherMode.CBC
        Dim encryptor As ICryptoTransform = aes.CreateEncryptor(keyBytes, initVectorBytes)
        Dim memoryStream As MemoryStream = New MemoryStream
        Dim cryptoStream As CryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' Writes the last block with the default PKCS7 padding; for example 5 UTF-8 bytes become
        ' 16 cipher bytes, then 24 Base64 characters.
        cryptoStream.FlushFinalBlock()
        Dim cipherTextBytes As Byte() = memoryStream.ToArray
        memoryStream.Close()
        cryptoStream.Close()
        Dim cipherText As String = Convert.ToBase64String(cipherTextBytes)
        Return cipherText
    End Function

    Public Function Decrypt(ByVal Tekst As String) As String
        Dim initVectorBytes As Byte() = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte() = Encoding.ASCII.GetBytes(saltValue)
        Dim cipherTextBytes As Byte() = Convert.FromBase64String(Tekst)
        Dim password As PasswordDeriveBytes = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes As Byte() = password.GetBytes(keySize / 8)
        Dim aes As RijndaelManaged = New RijndaelManaged
        aes.Mode = CipherMode.CBC
        Dim decryptor As ICryptoTransform = aes.CreateDecryptor(keyBytes, initVectorBytes)
        Dim memoryStream As MemoryStream = New MemoryStream(cipherTextBytes)
        Dim cryptoStream As CryptoStream = New CryptoStream(memoryStream, decryptor, CryptoStreamMode.Read)
        ' VB sizes arrays by upper bound, so this holds one byte more than the ciphertext, which
        ' is never shorter than the unpadded plaintext.
        Dim plainTextBytes As Byte() = New Byte(cipherTextBytes.Length) {}
        Dim decryptedByteCount As Integer = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        memoryStream.Close()
        cryptoStream.Close()
        ' Only the bytes Read reported are decoded, so the room left over in the buffer is
        ' dropped.
        Dim plainText As String = Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
        Return plainText
    End Function
End Class
