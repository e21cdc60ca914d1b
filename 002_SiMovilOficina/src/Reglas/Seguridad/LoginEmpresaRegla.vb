Imports System.Net.Http
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Login
Imports SiMovil.Oficina.Respuestas
Imports SiMovil.Oficina.Reglas
Imports SiMovil.Oficina.Reglas.Configuraciones
Imports SiMovil.Oficina.Entidades.Extensiones

Namespace Reglas.Seguridad
''' <summary>
''' Issues and checks company tokens built from a QR payload that carries a company code and a
''' branch.
''' </summary>
Public Class LoginEmpresaRegla
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a sample QR for the current branch, fills CodigoEmpresa from that branch's
    ''' parameters, and returns its text form.
    ''' </summary>
    Public Function GetDemoQR() As String
        Dim demoQR As New QRRequest With {
            .URLProduccion = "http://app.example/simovil.oficina",
            .URLTesting = "http://app.example/simovil.oficina.test",
            .IdSucursal = Parametros.GetEstoyAca.IdSucursal
        }
        demoQR.CodigoEmpresa = Parametros.GetParametros(demoQR.IdSucursal).CodigoEmpresa
        Return demoQR.ToString()
    End Function

    Public Function AuthenticateQR(qr As String) As AuthenticateResponseEmpresa

        Dim req As QRRequest = QRRequest.Parse(qr)
        ' The branch is defaulted first because the default company code is looked up by branch.
        If (Not req.IdSucursal.HasValue) Then req.IdSucursal = Parametros.GetEstoyAca.IdSucursal
        If (Not req.CodigoEmpresa.HasValue) Then req.CodigoEmpresa = Parametros.GetParametros(req.IdSucursal).CodigoEmpresa

        ' Each call creates a fresh token with a new GUID and the local time. Nothing is stored
        ' here; the token's text is returned to the caller.
        Dim tkn As New TokenEmpresa() With {
            .IdToken = Guid.NewGuid().ToString(),
            .CodigoEmpresa = req.CodigoEmpresa.IfNull,
            .IdSucursal = req.IdSucursal,
            .FechaToken = DateTime.Now
        }

        Return New AuthenticateResponseEmpresa(tkn.ToString, req)

    End Function

    ''' <summary>
    ''' Any parse failure and a null result both end as TokenValidationException with TokenInvalido;
    ''' the original exception is not passed on.
    ''' </summary>
    Friend Function ValidaTokenEmpresa(hdrs As ReceivedHeaders) As TokenEmpresa
        Dim tkn As TokenEmpresa
        Try
            tkn = TokenEmpresa.Parse(hdrs.TokenAsString)
        Catch ex As Exception
            Throw New TokenValidationException(ErrorResponseList.TokenInvalido)
        End Try

        If tkn Is Nothing Then Throw New TokenValidationException(ErrorResponseList.TokenInvalido)

        Return tkn
    End Function

End Class
End Namespace
