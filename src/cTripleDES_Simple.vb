Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' URL-safe TripleDES of short texts such as registration ids, keyed by a text (callers use
''' "EVT" &amp; the application path) together with the site's secret AppSettings("EncryptionKey"),
''' so that knowing the path is not enough to make or read an id. A text encrypted with an expiry
''' no longer decrypts after it.
''' </summary>
Public Class cTripleDES_Simple

    Private Shared Function Algorithm(ByVal Key As String) As TripleDES
        Dim TDES As TripleDES = TripleDES.Create()
        Using Hash As MD5 = MD5.Create()
            TDES.Key = Hash.ComputeHash(Encoding.UTF8.GetBytes(ConfigurationManager.AppSettings("EncryptionKey") & Key))
        End Using
        TDES.IV = New Byte(7) {}
        Return TDES
    End Function

    Public Shared Function SimpleEncrypt_URLSafe(ByVal PlainText As String, ByVal Key As String, Optional ByVal Expiry As Date = Nothing) As String
        Dim Data As Byte() = Encoding.UTF8.GetBytes(If(Expiry > Date.MinValue, Expiry.Ticks, 0L) & "|" & PlainText)
        Using TDES = Algorithm(Key), Encryptor = TDES.CreateEncryptor()
            Dim Cipher As Byte() = Encryptor.TransformFinalBlock(Data, 0, Data.Length)
            Return Convert.ToBase64String(Cipher).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
        End Using
    End Function

    ''' <summary>The plain text, or "" when CipherText was not made with Key, is damaged or has expired.</summary>
    Public Shared Function SimpleDecrypt_URLSafe(ByVal CipherText As String, ByVal Key As String) As String
        Try
            Dim B64 As String = NZStr(CipherText).Replace("-"c, "+"c).Replace("_"c, "/"c)
            Dim Cipher As Byte() = Convert.FromBase64String(B64.PadRight(B64.Length + (4 - B64.Length Mod 4) Mod 4, "="c))
            If Cipher.Length = 0 OrElse Cipher.Length Mod 8 <> 0 Then Return ""
            Using TDES = Algorithm(Key), Decryptor = TDES.CreateDecryptor()
                Dim Plain As String = Encoding.UTF8.GetString(Decryptor.TransformFinalBlock(Cipher, 0, Cipher.Length))
                Dim Bar As Integer = Plain.IndexOf("|"c)
                Dim Ticks As Long
                If Bar < 0 OrElse Not Long.TryParse(Plain.Substring(0, Bar), Ticks) Then Return ""
                If Ticks > 0 AndAlso Now.Ticks > Ticks Then Return ""
                Return Plain.Substring(Bar + 1)
            End Using
        Catch ex As FormatException
            Return ""
        Catch ex As CryptographicException
            Return ""
        End Try
    End Function

End Class
