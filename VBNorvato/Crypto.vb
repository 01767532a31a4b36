Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class Crypto

    ''' <summary>
    ''' Both functions decode these Base64 texts into key and IV bytes. The IV is used on every call
    ''' and callers cannot override it, so decryption matches only when the same rijnKey is given.
    ''' </summary>
    Private Const defaultKey As String = "BASE64_AES_KEY_PLACEHOLDER"
    Private Const defaultIV As String = "BASE64_AES_IV_PLACEHOLDER"

    ''' <summary>
    ''' Encodes Str as UTF-8, encrypts it with Rijndael under the default CBC mode and PKCS7
    ''' padding, and returns the ciphertext as Base64. An empty Str throws. A key that is not
    ''' Base64, or that decodes to a size Rijndael rejects, throws before Try and reaches the
    ''' caller. Failures inside Try return "".
    ''' </summary>
    Public Shared Function rijn_crypt(ByVal Str As String, Optional ByVal rijnKey As String = "") As String
        Dim Encrypted As Byte() = Nothing
        Dim ms As MemoryStream = Nothing
        Dim EncryptstreamWriter As CryptoStream = Nothing
        Dim Encryptor As ICryptoTransform = Nothing
        Dim EncryptorRijndael As RijndaelManaged = Nothing
        Dim StrsUni As String = ""

        If String.IsNullOrEmpty(Str) Then Throw New ArgumentNullException("Str")
        If String.IsNullOrEmpty(rijnKey) Then rijnKey = defaultKey

        EncryptorRijndael = New RijndaelManaged()
        EncryptorRijndael.Key = Convert.FromBase64String(rijnKey)
        EncryptorRijndael.IV = Convert.FromBase64String(defaultIV)
        Encryptor = EncryptorRijndael.CreateEncryptor(EncryptorRijndael.Key, EncryptorRijndael.IV)
        Try
            ms = New MemoryStream()
            EncryptstreamWriter = New CryptoStream(ms, Encryptor, CryptoStreamMode.Write)
            Dim inbytes As Byte() = Encoding.UTF8.GetBytes(Str)
            EncryptstreamWriter.Write(inbytes, 0, inbytes.Length)
            ' FlushFinalBlock writes the last padded block; without it, ms.ToArray would lack the
            ' final bytes.
            EncryptstreamWriter.FlushFinalBlock()
            Encrypted = ms.ToArray()
            StrsUni = Convert.ToBase64String(Encrypted)
            EncryptstreamWriter.Close()
            EncryptstreamWriter = Nothing
            ms.Close()
            ms = Nothing
        Catch exp As Exception
            StrsUni = ""
        End Try
        ReDim Encrypted(0)
        EncryptorRijndael.Clear()
        EncryptorRijndael = Nothing
        Return StrsUni
    End Function

    ''' <summary>
    ''' Reverses rijn_crypt: Base64 to bytes, decrypt, then UTF-8 to text. Unlike rijn_crypt, an
    ''' empty input returns "" instead of throwing. Bad Base64, a wrong key or bad padding is caught
    ''' and also gives "".
    ''' </summary>
    Public Shared Function rijn_decrypt(ByVal str As String, Optional ByVal rijnKey As String = "") As String
        Dim Decrypted As Byte() = Nothing
        Dim ms As MemoryStream = Nothing
        Dim DecryptstreamWriter As CryptoStream = Nothing
        Dim Decryptor As ICryptoTransform = Nothing
        Dim DecryptorRijndael As RijndaelManaged = Nothing
        Dim StrsUni As String = ""

        If String.IsNullOrEmpty(str) Then
            StrsUni = ""
        Else
            If String.IsNullOrEmpty(rijnKey) Then rijnKey = defaultKey

            DecryptorRijndael = New RijndaelManaged()
            DecryptorRijndael.Key = Convert.FromBase64String(rijnKey)
            DecryptorRijndael.IV = Convert.FromBase64String(defaultIV)
            Decryptor = DecryptorRijndael.CreateDecryptor(DecryptorRijndael.Key, DecryptorRijndael.IV)
            Try
                ms = New MemoryStream()
                ' The decryptor runs in write mode, so the ciphertext is pushed in and the
                ' plaintext collects in ms.
                DecryptstreamWriter = New CryptoStream(ms, Decryptor, CryptoStreamMode.Write)

                Dim inbytes As Byte() = Convert.FromBase64String(str)

                DecryptstreamWriter.Write(inbytes, 0, inbytes.Length)
                ' The padding check runs here, so a wrong key usually fails at this step and is
                ' caught below.
                DecryptstreamWriter.FlushFinalBlock()
                inbytes = ms.ToArray()
                StrsUni = Encoding.UTF8.GetString(inbytes, 0, inbytes.Length)
                DecryptstreamWriter.Close()
                ms.Close()
                DecryptstreamWriter = Nothing
                ms = Nothing
            Catch exp As Exception
                StrsUni = ""
            End Try
        End If


        Return StrsUni
    End Function
End Class
