Imports System.Security.Cryptography
Imports System
Imports System.Text

Public Class Security
    Private Shared lbtVector() As Byte = {&HF0, &H3, &H2D, &H1D, &H0, &H4C, &HAD, &H3B}
    Private Shared lscryptoKey As String = "CRYPTO_KEY_PLACEHOLDER"
    Public Shared Function EncodeString(ByVal sString As String) As String
        ' encodes a string
        Dim strOut As String
        strOut = Convert.ToBase64String(Text.ASCIIEncoding.ASCII.GetBytes(sString))

        Return strOut
    End Function

    Public Shared Function DecodeString(ByVal sString As String) As String
        ' decodes encoded string
        Dim strOut As String
        strOut = Text.ASCIIEncoding.ASCII.GetString(Convert.FromBase64String(sString))

        Return strOut
    End Function


    Public Shared Function psDecrypt(ByVal sQueryString As String) As String
        'Decrypt a string
        Dim buffer() As Byte
        Dim DES As New TripleDESCryptoServiceProvider
        Dim hashMD5 As New MD5CryptoServiceProvider
        Dim strOut As String

        Try
            ' convert Base64 encoded string to Byte Array.
            buffer = Convert.FromBase64String(sQueryString)

            'set the secret key for the tripleDES algorithm
            DES.Key = hashMD5.ComputeHash(Text.ASCIIEncoding.ASCII.GetBytes(lscryptoKey))

            'set the vector
            DES.IV = lbtVector

            'initialise the decryption object
            ' transform the specified region of bytes array to resultant bytes array.
            strOut = Encoding.UTF8.GetString(DES.CreateDecryptor().TransformFinalBlock(buffer, 0, buffer.Length))
            ' return the resulting byte array as a decrypted string
            Return strOut

        Catch ex As Exception
            Throw ex
        Finally
            DES.Clear()
            hashMD5.Clear()
            DES = Nothing
            hashMD5 = Nothing
        End Try

    End Function

    Public Shared Function psEncrypt(ByVal sInputVal As String) As String
        'Encrypt a string
        Dim buffer() As Byte
        Dim DES As New TripleDESCryptoServiceProvider
        Dim hashMD5 As New MD5CryptoServiceProvider

        Try

            ' convert input string to byte array
            buffer = Encoding.UTF8.GetBytes(sInputVal)

            'set the secret key for the tripleDES algorithm
            DES.Key = hashMD5.ComputeHash(Text.ASCIIEncoding.ASCII.GetBytes(lscryptoKey))

            'set the vector
            DES.IV = lbtVector

            ' transform the specified region of bytes array to resultant bytes array.
            sInputVal = Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(buffer, 0, buffer.Length))
            Return sInputVal
        Catch ex As CryptographicException
            Throw ex
        Catch ex As FormatException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally
            DES.Clear()
            hashMD5.Clear()
            DES = Nothing
            hashMD5 = Nothing

        End Try
    End Function


End Class
