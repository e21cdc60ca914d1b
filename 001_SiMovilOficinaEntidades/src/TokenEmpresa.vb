' Declares request header names and a company token class whose string form and parsing both go
' through EncryptionHelper, typed to TokenEmpresa.
Imports SiMovil.Oficina.Entidades.Archivos
Imports SiMovil.Oficina.Entidades.Comunes
Imports SiMovil.Oficina.Entidades.Stock

Public Enum Headers
    Token
    IdEmpresa
    CuitEmpresa
    NombreUsuario
    CorreoElectronico
    NumeroTelefonico
    DeviceId
    Version
    DevicePlatform
End Enum

Public Class TokenEmpresa
    Public Property IdToken As String
    Public Property CodigoEmpresa As Long
    ''' <summary>
    ''' Nullable, so a token can exist without a branch.
    ''' </summary>
    Public Property IdSucursal As Nullable(Of Integer)
    Public Property FechaToken As Date

    Public Overrides Function ToString() As String
        Return EncryptionHelper.ToString(Of TokenEmpresa)(Me)
    End Function

    ''' <summary>
    ''' Shared, so it builds an instance from text and is the counterpart of ToString.
    ''' </summary>
    Public Shared Function Parse(valor As String) As TokenEmpresa
        Return EncryptionHelper.Parse(Of TokenEmpresa)(valor)
    End Function

End Class
