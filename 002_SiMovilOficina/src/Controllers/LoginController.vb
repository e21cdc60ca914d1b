' Exposes the login endpoints under api/login: a demo QR, QR validation for a company, and user
' authentication that needs a valid company token in the headers. Each action handles its own
' exceptions instead of using EjecutaConControlExcepcion. A LoginErrorException gives 401 with
' LoginErrorResponse, any other exception gives 500, and a Nothing result from the rule becomes
' 401 with InvalidLogin.
Imports System.Web.Http
Imports System.Web.Http.Description
Imports SiMovil.Oficina.Controllers.Ayudantes
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Login
Imports SiMovil.Oficina.Reglas.Seguridad
Imports SiMovil.Oficina.Respuestas

Namespace Controllers
    <RoutePrefix("api/login")>
    Public Class LoginController
        Inherits CommonApiController

        <Route("demoqr")>
        <ResponseType(GetType(String))>
        <HttpGet>
        Public Function DemoQR() As System.Web.Http.IHttpActionResult
            Try
                Dim qr As String = (New LoginEmpresaRegla).GetDemoQR
                Return Me.Ok(qr)
            Catch ex As LoginErrorException
                Return Me.Content(Net.HttpStatusCode.Unauthorized, New LoginErrorResponse(ex))
            Catch ex As Exception
                Return InternalServerError(ex)
            End Try
        End Function

        ''' <summary>
        ''' Valida un QR y retorna los datos necesarios para autenticarse
        ''' </summary>
        ''' <param name="qr"></param>
        ''' <returns></returns>
        <Route("authenticateqr")>
        <ResponseType(GetType(IEnumerable(Of AuthenticateResponseEmpresa)))>
        <HttpPost>
        Public Function AuthenticateQR(<FromBody()> qr As QRLoginRequest) As System.Web.Http.IHttpActionResult
            ' A missing body binds to Nothing and is answered with 400 before any rule runs.
            If qr Is Nothing Then
                Return BadRequest("QR Null")
            End If
            Try
                Dim valido = (New LoginEmpresaRegla().AuthenticateQR(qr.QR))
                ' A Nothing result means the QR was not accepted, as opposed to an error raised
                ' while checking it.
                If valido Is Nothing Then
                    Return Content(Net.HttpStatusCode.Unauthorized, New TokenValidationResponse(ErrorResponseList.InvalidLogin))
                Else
                    Return Me.Ok(valido)
                End If
            Catch ex As LoginErrorException
                Return Me.Content(Net.HttpStatusCode.Unauthorized, New LoginErrorResponse(ex))
            Catch ex As Exception
                Return InternalServerError(ex)
            End Try
        End Function


        ''' <summary>
        ''' Efectua el login y retorna los datos necesarios para sincronizar
        ''' </summary>
        ''' <param name="login"></param>
        ''' <returns></returns>
        <Route("authenticate")>
        <ResponseType(GetType(IEnumerable(Of AuthenticateResponse)))>
        <HttpPost()>
        Public Function Authenticate(login As LoginRequest) As System.Web.Http.IHttpActionResult
            Dim reglaLogin As New LoginRegla
            If login Is Nothing Then
                Return BadRequest("Login Null")
            End If
            Try
                ' The company token is validated first; its result goes to Authenticate together
                ' with a second ReceivedHeaders built over the same ctx.
                Dim valido = reglaLogin.Authenticate(New LoginEmpresaRegla().ValidaTokenEmpresa(New ReceivedHeaders(ctx)), login, New ReceivedHeaders(ctx))
                If valido Is Nothing Then
                    Return Content(Net.HttpStatusCode.Unauthorized, New TokenValidationResponse(ErrorResponseList.InvalidLogin))
                Else
                    Return Me.Ok(valido)
                End If
            Catch ex As LoginErrorException
                Return Me.Content(Net.HttpStatusCode.Unauthorized, New LoginErrorResponse(ex))
            Catch ex As Exception
                Return InternalServerError(ex)
            End Try
        End Function

    End Class
End Namespace
