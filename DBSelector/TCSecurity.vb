Imports System.Security.Cryptography
Imports System.Text

Namespace Global.TCSecurity

    Public Class TCSecurityHelper
        Private Const CryptKey As String = "CyviNia MelvaLor Configuration"
        Private Const ServiceKey As String = "CyviNia MelvaLor Service"

        Private Function TripleDES() As TripleDESCryptoServiceProvider
            Dim des As New TripleDESCryptoServiceProvider
            des.Key = New MD5CryptoServiceProvider().ComputeHash(Encoding.UTF8.GetBytes(CryptKey))
            des.Mode = CipherMode.ECB
            des.Padding = PaddingMode.PKCS7
            Return des
        End Function

        ''' <summary>
        ''' Encrypts the text with TripleDES and returns it as Base64. An empty string stays empty.
        ''' </summary>
        Public Function Encrypt3DES(ByVal PlainText As String) As String
            If PlainText = "" Then Return ""
            Dim data As Byte() = Encoding.UTF8.GetBytes(PlainText)
            Return Convert.ToBase64String(TripleDES.CreateEncryptor.TransformFinalBlock(data, 0, data.Length))
        End Function

        Public Function Decrypt3DES(ByVal CipherText As String) As String
            If CipherText = "" Then Return ""
            Dim data As Byte() = Convert.FromBase64String(CipherText)
            Return Encoding.UTF8.GetString(TripleDES.CreateDecryptor.TransformFinalBlock(data, 0, data.Length))
        End Function

        ''' <summary>
        ''' A new six-digit code for the service-code prompt.
        ''' </summary>
        Public Function GetServiceCode() As String
            Return New Random().Next(100000, 1000000).ToString
        End Function

        ''' <summary>
        ''' The answer that support gives for a service code: eight capital hex digits.
        ''' </summary>
        Public Function CryptServiceCode(ByVal ServiceCode As String) As String
            Dim hash As Byte() = New HMACSHA1(Encoding.UTF8.GetBytes(ServiceKey)).ComputeHash(Encoding.UTF8.GetBytes(ServiceCode))
            Return BitConverter.ToString(hash, 0, 4).Replace("-", "").ToUpper
        End Function
    End Class

End Namespace
