Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Keeps the passwords in the INI file: the framework's ProtectedData for the current Windows
''' account, with the key as entropy, stored as Base64. Decrypt does not throw; a failure comes back
''' as text starting with "EXCEPTION: ", which every caller tests for.
''' </summary>
Public Class Encryptor
    Public Shared Function Encrypt(text As String, key As String) As String
        Dim data As Byte() = ProtectedData.Protect(Encoding.UTF8.GetBytes(text), Encoding.UTF8.GetBytes(key), DataProtectionScope.CurrentUser)
        Return Convert.ToBase64String(data)
    End Function

    Public Shared Function Decrypt(text As String, key As String) As String
        Try
            Dim data As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(text), Encoding.UTF8.GetBytes(key), DataProtectionScope.CurrentUser)
            Return Encoding.UTF8.GetString(data)
        Catch ex As Exception
            Return "EXCEPTION: " & ex.Message
        End Try
    End Function
End Class
