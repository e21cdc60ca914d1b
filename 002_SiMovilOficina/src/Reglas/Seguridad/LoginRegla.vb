Imports System.Net.Http
Imports Microsoft.AspNet.Identity
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Login
Imports SiMovil.Oficina.Respuestas
Imports SiMovil.Oficina.Reglas

Namespace Reglas.Seguridad
Public Class LoginRegla
    Public Sub New()
    End Sub

    Public Function Authenticate(tokenEmpresa As TokenEmpresa, login As LoginRequest, hdrs As ReceivedHeaders) As AuthenticateResponse
        'Validamos el usuario y contraseña; la clave se guarda como hash de PasswordHasher
        Dim usuario = New Usuarios().GetUno(login.Username, Base.AccionesSiNoExisteRegistro.Nulo)
        If usuario IsNot Nothing AndAlso New PasswordHasher().VerifyHashedPassword(usuario.Clave, If(login.Password, "")) <> PasswordVerificationResult.Failed Then

            If usuario.UsuarioEsCalidad AndAlso usuario.UsuarioEsProduccion Then Throw New LoginErrorException($"El usuario {usuario.IdUsuario} tiene configurado perfil de Producción y Calidad. No puede ingresar.")

            Dim tkn As New Token() With {
                .IdToken = Guid.NewGuid().ToString(),
                .CodigoEmpresa = tokenEmpresa.CodigoEmpresa,
                .IdSucursal = tokenEmpresa.IdSucursal,
                .Username = login.Username,
                .FechaToken = DateTime.UtcNow,
                .DeviceId = hdrs.DeviceId
            }
            Return New AuthenticateResponse With {.Token = tkn.ToString, .Permisos = {"app.ofi.consultarprecios", "app.ofi.actualizarstock"}}
        End If
        Return Nothing
    End Function

    Friend Function ValidaToken(hdrs As ReceivedHeaders) As Token
        Dim tkn As Token
        Try
            tkn = Token.Parse(hdrs.TokenAsString)
        Catch ex As Exception
            Throw New TokenValidationException(ErrorResponseList.TokenInvalido)
        End Try

        If tkn Is Nothing Then Throw New TokenValidationException(ErrorResponseList.TokenInvalido)

        'Validamos si el token ha expirado.
        If My.Settings.VencimientoToken_DiasDesdeMedianoche > 0 Then
            'Es válido el token sólo hasta las 00:00 hs, contando los días configurados desde el día para el cual se emitió el token.
            If tkn.FechaToken.ToLocalTime().Date.AddDays(My.Settings.VencimientoToken_DiasDesdeMedianoche) < DateTime.Today Then Throw New TokenValidationException(ErrorResponseList.TokenVencido)
        End If

        'Validamos otro tipo de vencimiento.
        If My.Settings.VencimientoToken_MinutosDesdeAlta > 0 Then
            'Es válido el token sólo durante los minutos configurados desde su emisión.
            If tkn.FechaToken.AddMinutes(My.Settings.VencimientoToken_MinutosDesdeAlta) < DateTime.UtcNow Then Throw New TokenValidationException(ErrorResponseList.TokenVencido)
        End If

        If My.Settings.ValidezToken_VerificarDeviceId Then
            If tkn.DeviceId <> hdrs.DeviceId Then Throw New TokenValidationException(ErrorResponseList.TokenInvalido)
        End If

        Return tkn

    End Function

End Class
End Namespace
