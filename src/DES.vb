Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Public NotInheritable Class DES
    ''' <summary>
    ''' Holds the key and IV set in the constructor; each encrypt or decrypt call builds a fresh
    ''' transform from them.
    ''' </summary>
    Private TripleDes As New TripleDESCryptoServiceProvider
    ''' <summary>
    ''' Hashes the UTF-16 bytes of the text with SHA-1 and resizes the 20-byte digest to length
    ''' bytes, keeping the leading bytes and zero-filling any extra. For example, a 192-bit key size
    ''' gives length 24, so 20 hash bytes plus 4 zero bytes.
    ''' </summary>
    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim sha1 As New SHA1CryptoServiceProvider
        Dim keyBytes() As Byte = Encoding.Unicode.GetBytes(key)
        Dim hash() As Byte = sha1.ComputeHash(keyBytes)
        ReDim Preserve hash(length - 1)
        Return hash
    End Function
    Sub New()
        ' Must run first so CryptKey is filled before it is hashed into the key.
        GenerateKey()
        TripleDes.Key = TruncateHash(PluginSettings.Instance.CryptKey, TripleDes.KeySize \ 8)
        ' The IV depends on no stored setting, so every instance on every run derives the same
        ' one.
        TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
    End Sub
    Public Function EncryptData(ByVal plaintext As String) As String
        If plaintext = "" Then 'if no text is given, return the original text
            Return plaintext
        End If
        ' In VB, Nothing compares equal to "", so null input was already returned above.
        Dim plaintextBytes() As Byte = Encoding.Unicode.GetBytes(plaintext)
        Try
            Dim ms As New System.IO.MemoryStream
            Dim encStream As New CryptoStream(ms, TripleDes.CreateEncryptor(), CryptoStreamMode.Write)
            encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
            ' Writes the final padded block, so the memory stream holds the whole ciphertext
            ' before it is read. For example, 10 characters give 20 bytes, padded to 24, giving 32
            ' Base64 characters.
            encStream.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray)
        Catch ex As Exception
            DebugData.Instance.AddMessage("DES Encrypt Error: " + ex.Message)
            ' Errors are logged and returned as "", so callers cannot tell a failure from empty
            ' input.
            Return ""
        End Try
    End Function
    Public Function DecryptData(ByVal encryptedtext As String) As String
        If encryptedtext = "" Then 'if no text is given, return the original text
            Return encryptedtext
        End If
        ' This call sits outside the Try, so malformed Base64 throws to the caller instead of
        ' being logged.
        Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
        Try
            Dim ms As New System.IO.MemoryStream
            Dim decStream As New CryptoStream(ms, TripleDes.CreateDecryptor(), CryptoStreamMode.Write)
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            ' Checks and removes the padding; ciphertext made with another key normally fails here
            ' and is caught below.
            decStream.FlushFinalBlock()
            Return Encoding.Unicode.GetString(ms.ToArray)
        Catch ex As Exception
            DebugData.Instance.AddMessage("DES Decrypt Error: " + ex.Message)
            Return ""
        End Try
    End Function

    Public Sub GenerateKey() 'genrate key and save it to registry
        ' A key is made only when none is stored, so an existing key is kept and earlier
        ' ciphertext stays readable.
        If PluginSettings.Instance.CryptKey = "" Then
            DebugData.Instance.AddMessage("Generating crypt key")
            Dim myGuidString As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"
            Dim key As New StringBuilder()
            Using myRndNumber As New RNGCryptoServiceProvider
                Dim rndBytes(3) As Byte
                Dim I As Integer
                I = 1
                Do
                    myRndNumber.GetBytes(rndBytes)
                    ' Four random bytes as an unsigned value, modulo 36, pick one character. For
                    ' example, 100 mod 36 = 28 selects "2".
                    Dim myRnd As Integer = CInt(BitConverter.ToUInt32(rndBytes, 0) Mod CUInt(myGuidString.Length))
                    key.Append(myGuidString.Substring(myRnd, 1))
                    I = I + 1
                Loop While I <= 24
            End Using
            PluginSettings.Instance.CryptKey = key.ToString
        End If
    End Sub

End Class
