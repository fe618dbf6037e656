Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

''' <summary>
''' Encrypts and decrypts strings with AES, deriving the key and IV from the reversed Password
''' through Rfc2898DeriveBytes. CryptText returns Base64 of the encrypted UTF-8 bytes, and
''' DecryptText reverses that. Both functions must derive the key and IV identically, so their setup
''' steps must stay matched.
''' </summary>
Module MOD_Crypt
    Const Password As String = "<ENCRYPTION_PASSWORD>"

    Function CryptText(ByVal PlainText As String) As String
        Dim Secret As String = RString(Password)
        Dim Rij As New AesManaged
        Dim PlainBytes As Byte()
        Dim Salt As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
        Dim Rfc2898 As New Rfc2898DeriveBytes(Secret, Salt)

        Rij.Key = Rfc2898.GetBytes(Rij.Key.Length)
        ' The IV takes the bytes that follow the key from the same derivation, so this call order
        ' must be the same in both functions.
        Rij.IV = Rfc2898.GetBytes(Rij.IV.Length)
        Dim Output As New IO.MemoryStream
        Dim Encryptor As New CryptoStream(Output, Rij.CreateEncryptor, CryptoStreamMode.Write)

        PlainBytes = Encoding.UTF8.GetBytes(PlainText)
        Encryptor.Write(PlainBytes, 0, PlainBytes.Length)
        ' Close flushes the final padded block into Output before Output is read.
        Encryptor.Close()

        CryptText = Convert.ToBase64String(Output.ToArray)
    End Function

    Function DecryptText(ByVal CryptedText As String) As String
        Dim Secret As String = RString(Password)
        Dim Rij As New AesManaged
        Dim EncryptedBytes As Byte()
        Dim Salt As Byte() = {0, 0, 0, 0, 0, 0, 0, 0}
        Dim Rfc2898 As New Rfc2898DeriveBytes(Secret, Salt)

        Rij.Key = Rfc2898.GetBytes(Rij.Key.Length)
        Rij.IV = Rfc2898.GetBytes(Rij.IV.Length)
        Dim Output As New IO.MemoryStream
        Dim Decryptor As New CryptoStream(Output, Rij.CreateDecryptor, CryptoStreamMode.Write)

        Try
            EncryptedBytes = Convert.FromBase64String(CryptedText)
            Decryptor.Write(EncryptedBytes, 0, EncryptedBytes.Length)
            Decryptor.Close()
            DecryptText = Encoding.UTF8.GetString(Output.ToArray)
        Catch
            ' Invalid Base64, a wrong key or bad padding returns this marker instead of throwing.
            DecryptText = "*****"
        End Try
    End Function

    Private Function RString(ByVal StrIn As String) As String
        RString = ""
        Dim I As Integer
        Dim L As Integer = StrIn.Length
        ' Reads backwards: I=1 takes index L-1 and I=L takes index 0, so "abc" becomes "cba".
        For I = 1 To L
            RString = RString & StrIn.Chars(L - I)
        Next
    End Function
End Module
