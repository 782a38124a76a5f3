Imports System.Security.Cryptography

' Triple DES over a key string: key and IV are taken from its SHA1 hash, the result is Base64 text.
Public NotInheritable Class Simple3Des
    ''' <summary>
    ''' Each instance holds one provider whose Key and IV are set in the constructor. An instance
    ''' therefore decrypts what any instance built from the same key string encrypts.
    ''' </summary>
    Private TripleDes As New TripleDESCryptoServiceProvider

    Sub New(ByVal key As String)
        ' With the provider's default 192-bit key size this asks for 24 bytes. SHA1 yields 20, and
        ' ReDim Preserve pads the rest with zero bytes; for the 8-byte IV it keeps the first 8
        ' hash bytes.
        TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
        ' The IV does not depend on the key string, so every instance uses the same IV.
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub

    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim keyBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    Public Function EncryptData(ByVal plaintext As String) As String
        Dim plaintextBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(plaintext)
        Dim ms As New System.IO.MemoryStream
        Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
        encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
        ' FlushFinalBlock writes the padded last block; without it the output would lack its final
        ' bytes.
        encStream.FlushFinalBlock()
        Return Convert.ToBase64String(ms.ToArray)
    End Function

    ' Raises CryptographicException when the text was encrypted under another key.
    Public Function DecryptData(ByVal encryptedtext As String) As String
        ' Text that is not Base64 fails here with a FormatException before any decryption starts.
        Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
        Dim ms As New System.IO.MemoryStream
        Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
        decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
        decStream.FlushFinalBlock()
        Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
    End Function
End Class
