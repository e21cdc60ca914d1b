Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization

''' <summary>
''' Encodes the tokens and the QR text: the object as JSON, encrypted with AES under the key that
''' this class holds, then signed, as Base64 text that fits a header and a QR.
''' </summary>
Public NotInheritable Class EncryptionHelper

    Private Shared ReadOnly Clave As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("7Qv#2mLx!Rk9@pWz$4Ht&8Nc*5Jy%3Bd"))
    Private Shared ReadOnly ClaveFirma As Byte() = SHA256.Create().ComputeHash(Clave)
    Private Const LargoIV As Integer = 16
    Private Const LargoFirma As Integer = 32

    Public Shared Overloads Function ToString(Of T)(obj As T) As String
        Using aes As Aes = Aes.Create()
            aes.Key = Clave
            aes.GenerateIV()
            Dim datos = Encoding.UTF8.GetBytes(New JavaScriptSerializer().Serialize(obj))
            Dim cifrado = aes.IV.Concat(aes.CreateEncryptor().TransformFinalBlock(datos, 0, datos.Length)).ToArray()
            Return Convert.ToBase64String(cifrado.Concat(Firmar(cifrado)).ToArray())
        End Using
    End Function

    ''' <summary>
    ''' Text that is not Base64, or whose signature does not match, throws before anything is
    ''' decrypted.
    ''' </summary>
    Public Shared Function Parse(Of T)(text As String) As T
        Dim bytes = Convert.FromBase64String(text)
        If bytes.Length < LargoIV + LargoFirma Then Throw New CryptographicException("Texto cifrado incompleto")
        Dim cifrado = bytes.Take(bytes.Length - LargoFirma).ToArray()
        If Not Firmar(cifrado).SequenceEqual(bytes.Skip(cifrado.Length)) Then Throw New CryptographicException("Firma invalida")
        Using aes As Aes = Aes.Create()
            aes.Key = Clave
            aes.IV = cifrado.Take(LargoIV).ToArray()
            Dim datos = aes.CreateDecryptor().TransformFinalBlock(cifrado, LargoIV, cifrado.Length - LargoIV)
            Return New JavaScriptSerializer().Deserialize(Of T)(Encoding.UTF8.GetString(datos))
        End Using
    End Function

    Private Shared Function Firmar(datos As Byte()) As Byte()
        Using hmac As New HMACSHA256(ClaveFirma)
            Return hmac.ComputeHash(datos)
        End Using
    End Function

End Class
