' Issues OAuth bearer tokens through the OWIN authorization server for the resource owner password
' grant. GrantResourceOwnerCredentials checks the user name and password with the
' ApplicationUserManager taken from the OWIN context. It then builds two claims identities for the
' same user: one goes into the token ticket, and the other is signed in as a cookie. The ticket
' carries the userName property from CreateProperties, and TokenEndpoint copies that property into
' the token response. Client checks accept token requests only when they carry no client id, and
' accept redirects only for the public client id to the site root.
Imports System.Security.Claims
Imports System.Threading.Tasks
Imports Microsoft.AspNet.Identity.Owin
Imports Microsoft.Owin.Security
Imports Microsoft.Owin.Security.Cookies
Imports Microsoft.Owin.Security.OAuth

Public Class ApplicationOAuthProvider
    Inherits OAuthAuthorizationServerProvider

    ''' <summary>
    ''' Client id whose redirect URI may be validated; it is set once by the constructor and cannot
    ''' be null.
    ''' </summary>
    Private ReadOnly _publicClientId As String

    Public Sub New(publicClientId As String)
        If publicClientId Is Nothing Then
            Throw New ArgumentNullException("publicClientId")
        End If

        _publicClientId = publicClientId
    End Sub

    Public Overrides Function TokenEndpoint(context As OAuthTokenEndpointContext) As Task
        ' Each ticket property, such as userName from CreateProperties, becomes an extra field of
        ' the token response, so the client sees it beside the access token.
        For Each [property] As KeyValuePair(Of String, String) In context.Properties.Dictionary
            context.AdditionalResponseParameters.Add([property].Key, [property].Value)
        Next

        Return Task.FromResult(Of Object)(Nothing)
    End Function

    Public Overrides Function ValidateClientAuthentication(context As OAuthValidateClientAuthenticationContext) As Task
        ' Resource owner password credentials does not provide a client ID.
        If context.ClientId Is Nothing Then
            ' When a client id is present the context stays unvalidated, and the token request is
            ' rejected.
            context.Validated()
        End If

        Return Task.FromResult(Of Object)(Nothing)
    End Function

    Public Overrides Function ValidateClientRedirectUri(context As OAuthValidateClientRedirectUriContext) As Task
        If context.ClientId = _publicClientId Then
            ' This is the root of the current request: a call to /api/Account on a host gives that
            ' host followed by "/". Only that exact absolute URI passes as the redirect.
            Dim expectedRootUri = New Uri(context.Request.Uri, "/")

            If expectedRootUri.AbsoluteUri = context.RedirectUri Then
                context.Validated()
            End If
        End If

        Return Task.FromResult(Of Object)(Nothing)
    End Function

    Public Shared Function CreateProperties(userName As String) As AuthenticationProperties
        Dim data As IDictionary(Of String, String) = New Dictionary(Of String, String)() From {
{"userName", userName}
}
        Return New AuthenticationProperties(data)
    End Function

    Public Overrides Async Function GrantResourceOwnerCredentials(context As OAuthGrantResourceOwnerCredentialsContext) As Task

        Dim userManager = context.OwinContext.GetUserManager(Of ApplicationUserManager)()
        ' FindAsync yields Nothing when the name or password does not match.
        Dim user As ApplicationUser = Await userManager.FindAsync(context.UserName, context.Password)

        If user Is Nothing Then
            ' Returning without Validated leaves no ticket, so the token endpoint answers with
            ' this invalid_grant error.
            context.SetError("invalid_grant", "The user name or password is incorrect.")
            Return
        End If

        ' The two identities differ only in authentication type: this one backs the bearer token,
        ' and the next is used for the cookie sign-in.
        Dim oAuthIdentity As ClaimsIdentity = Await user.GenerateUserIdentityAsync(userManager, OAuthDefaults.AuthenticationType)
        Dim cookiesIdentity As ClaimsIdentity = Await user.GenerateUserIdentityAsync(userManager, CookieAuthenticationDefaults.AuthenticationType)

        Dim properties As AuthenticationProperties = CreateProperties(user.UserName)
        Dim ticket = New AuthenticationTicket(oAuthIdentity, properties)
        context.Validated(ticket)
        ' Signs in the cookie identity alongside the issued token.
        context.Request.Context.Authentication.SignIn(cookiesIdentity)
    End Function
End Class
