' Stand-in for the maker's library VALSALOR.Tools (JF_Encryption): written from 002's callers.

Imports System.Security.Cryptography
Imports System.Text

Namespace VALSALOR.Tools

    ''' <summary>
    ''' Reversible AES encryption of short texts. Encrypted text carries a marker prefix, so
    ''' encrypting it again leaves it as it is. Without a key an internal one is used.
    ''' </summary>
    Public Class JF_Encryption

        Private Const Marker As String = "#JFENC1#"
        Private Const InternalKey As String = "VALSALOR.Tools.JF_Encryption/internal-key"
        Private Shared ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("JF_Encryption.Salt")

        Public Shared Function EncryptAuto(s As String, Optional key As String = Nothing) As String
            If String.IsNullOrEmpty(s) OrElse s.StartsWith(Marker, StringComparison.Ordinal) Then Return s
            Using aes = AesCreate(key)
                Using enc = aes.CreateEncryptor()
                    Dim plain = Encoding.UTF8.GetBytes(s)
                    Return Marker & Convert.ToBase64String(enc.TransformFinalBlock(plain, 0, plain.Length))
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Plain text of an encrypted value; text without the marker (or that does not decrypt)
        ''' comes back unchanged.
        ''' </summary>
        Public Shared Function DecryptIfEncrypted(s As String, Optional key As String = Nothing) As String
            If String.IsNullOrEmpty(s) OrElse Not s.StartsWith(Marker, StringComparison.Ordinal) Then Return s
            Try
                Dim cipher = Convert.FromBase64String(s.Substring(Marker.Length))
                Using aes = AesCreate(key)
                    Using dec = aes.CreateDecryptor()
                        Return Encoding.UTF8.GetString(dec.TransformFinalBlock(cipher, 0, cipher.Length))
                    End Using
                End Using
            Catch ex As Exception
                Return s
            End Try
        End Function

        ''' <summary>
        ''' Key and IV derived from the pass phrase, so the same text always gives the same
        ''' encrypted form.
        ''' </summary>
        Private Shared Function AesCreate(key As String) As Aes
            Dim derive As New Rfc2898DeriveBytes(If(String.IsNullOrEmpty(key), InternalKey, key), Salt, 1000)
            Dim aes = System.Security.Cryptography.Aes.Create()
            aes.Key = derive.GetBytes(32)
            aes.IV = derive.GetBytes(16)
            aes.Mode = CipherMode.CBC
            aes.Padding = PaddingMode.PKCS7
            Return aes
        End Function

    End Class

End Namespace
