Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' Stores a string-to-string dictionary in a file as AES-encrypted Base64 text and reads it back.
''' SaveEncryptedConfig serializes to JSON and then calls EncryptString, and LoadEncryptedConfig
''' reverses this through DecryptString. Both directions derive the same key and IV from the shared
''' secretKey passphrase, so a file opens only under the passphrase it was saved with.
''' </summary>
Public Class LocalConfigHelper
    ' The passphrase is no part of the program: it is the CONFIG_SECRET_KEY setting of App.config,
    ' set for each installation.
    Private Shared ReadOnly secretKey As String = System.Configuration.ConfigurationManager.AppSettings("CONFIG_SECRET_KEY")

    Public Shared Sub SaveEncryptedConfig(filePath As String, parameters As Dictionary(Of String, String))
        Dim json As String = JsonConvert.SerializeObject(parameters)
        Dim encrypted As String = EncryptString(json, secretKey)
        File.WriteAllText(filePath, encrypted)
    End Sub

    Public Shared Function LoadEncryptedConfig(filePath As String) As Dictionary(Of String, String)
        Dim encrypted As String = File.ReadAllText(filePath)
        Dim json As String = DecryptString(encrypted, secretKey)
        Return JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(json)
    End Function

    Private Shared Function EncryptString(plainText As String, key As String) As String
        Dim aesAlg As Aes = Aes.Create()
        Dim keyBytes As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(key, Encoding.UTF8.GetBytes("SALT1234"))
        aesAlg.Key = keyBytes.GetBytes(32)
        ' Key and IV come from one derived byte stream: the first 32 bytes form the key and the
        ' next 16 the IV. DecryptString repeats the same calls in the same order, so changing
        ' either order or length makes every saved file unreadable.
        aesAlg.IV = keyBytes.GetBytes(16)

        Using ms As MemoryStream = New MemoryStream()
            Using cs As CryptoStream = New CryptoStream(ms, aesAlg.CreateEncryptor(), CryptoStreamMode.Write)
                Using sw As StreamWriter = New StreamWriter(cs)
                    sw.Write(plainText)
                End Using
            End Using
            ' The array is read only after the CryptoStream has been disposed, because disposing
            ' it writes the final padded block.
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    Private Shared Function DecryptString(cipherText As String, key As String) As String
        Dim aesAlg As Aes = Aes.Create()
        Dim keyBytes As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(key, Encoding.UTF8.GetBytes("SALT1234"))
        aesAlg.Key = keyBytes.GetBytes(32)
        aesAlg.IV = keyBytes.GetBytes(16)

        Dim buffer As Byte() = Convert.FromBase64String(cipherText)

        Using ms As MemoryStream = New MemoryStream(buffer)
            Using cs As CryptoStream = New CryptoStream(ms, aesAlg.CreateDecryptor(), CryptoStreamMode.Read)
                Using sr As StreamReader = New StreamReader(cs)
                    Return sr.ReadToEnd()
                End Using
            End Using
        End Using
    End Function
End Class
