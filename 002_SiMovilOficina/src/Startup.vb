Imports Microsoft.AspNet.Identity.Owin
Imports Microsoft.Owin
Imports Microsoft.Owin.Security.Cookies
Imports Microsoft.Owin.Extensions
Imports Microsoft.Owin.Security.OAuth
Imports Owin

<Assembly: OwinStartup(GetType(SiMovil.Oficina.Startup))>

''' <summary>
''' The OWIN start: the user manager for each request, the cookie sign-in and the OAuth token
''' endpoint at /Token.
''' </summary>
Public Class Startup
    Public Sub Configuration(app As IAppBuilder)
        app.CreatePerOwinContext(Of ApplicationUserManager)(AddressOf ApplicationUserManager.Create)
        app.UseCookieAuthentication(New CookieAuthenticationOptions())
        app.UseOAuthAuthorizationServer(New OAuthAuthorizationServerOptions With {
            .TokenEndpointPath = New PathString("/Token"),
            .Provider = New ApplicationOAuthProvider("self"),
            .AllowInsecureHttp = True
        })
        ' Mono's pipeline runs the request's handler after PreRequestHandlerExecute even when the
        ' middleware has answered; at the Authenticate stage the answer ends the request.
        app.UseStageMarker(PipelineStage.Authenticate)
    End Sub
End Class
