Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class RTMCrypt
    ' Triple DES Provider
    Private TripleDes As TripleDESCryptoServiceProvider

    ' TruncateHash() used in order to make sure we have a valid key length
    ' if key is too short, just pad it (not best security, but whatever), if key is too long, truncate it
    Private Function TruncateHash(
     ByVal key As String,
     ByVal length As Integer) As Byte()

        Dim sha1 = New SHA1CryptoServiceProvider()

        ' Hash the key
        Dim keyBytes = Encoding.Unicode.GetBytes(key)
        Dim hash = sha1.ComputeHash(keyBytes)

        ' Truncate or pad the hash
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    ' Also give you Encrypt and Decrypt methods
    Public Function EncryptData(
     ByVal plaintext As String) As String

        ' Convert the plaintext string to a byte array
        Dim plaintextBytes As Byte() = Encoding.Unicode.GetBytes(plaintext)

        ' Create the stream
        Dim ms As New System.IO.MemoryStream
        ' Create the encoder to write to the stream
        Dim encStream As New CryptoStream(ms,
            TripleDes.CreateEncryptor(),
              System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        encStream.FlushFinalBlock()

        ' Convert the encrypted stream to a printable string
        Return Convert.ToBase64String(ms.ToArray)
    End Function
    Public Function DecryptData(
     ByVal encryptedtext As String) As String

        ' Convert the encrypted text string to a byte array
        Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedtext)

        ' Create the stream
        Dim ms As New System.IO.MemoryStream
        ' Create the decoder to write to the stream
        Dim decStream As New CryptoStream(ms,
            TripleDes.CreateDecryptor(),
            System.Security.Cryptography.CryptoStreamMode.Write)

        ' Use the crypto stream to write the byte array to the stream
        decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        decStream.FlushFinalBlock()

        ' Convert the plaintext stream to a string
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray)

    End Function

    Public Sub New(ByVal key As String)

        ' Initialize the crypto provider
        TripleDes = New TripleDESCryptoServiceProvider

        ' TruncateHash() ensures the Key fits the ideal key length
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

End Class
