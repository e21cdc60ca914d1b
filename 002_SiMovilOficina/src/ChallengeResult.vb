' Web API action result that starts an external login challenge and answers 401 Unauthorized.
Imports System.Net
Imports System.Net.Http
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.Owin.Security
Imports Owin
Imports System.Web.Http

Public Class ChallengeResult
    Implements IHttpActionResult

    Public Sub New(loginProvider As String, controller As ApiController)
        Me.LoginProvider = loginProvider
        ' The request is captured from the controller when the result is built, not when it runs.
        Request = controller.Request
    End Sub

    Public Property LoginProvider As String
    Public Property Request As HttpRequestMessage

    Public Function ExecuteAsync(cancellationToken As CancellationToken) As Task(Of HttpResponseMessage) Implements IHttpActionResult.ExecuteAsync
        ' The challenge is recorded on the OWIN authentication manager. Middleware for that login
        ' provider can then turn the 401 below into its own challenge response.
        Request.GetOwinContext().Authentication.Challenge(LoginProvider)

        Dim response = New HttpResponseMessage(HttpStatusCode.Unauthorized) With {
            .RequestMessage = Request
        }

        Return Task.FromResult(Of HttpResponseMessage)(response)
    End Function
End Class
