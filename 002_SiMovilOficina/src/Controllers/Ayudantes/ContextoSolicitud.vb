' Reads request data for rule code through IContextoSolicitud: header values, HTTP method, URI and
' client address. Every call goes through the wrapped controller's current Request, so it only
' works once the framework has attached a request to that controller.
Imports System.Security.Principal
Imports System.ServiceModel.Channels
Imports System.Web
Imports System.Web.Http

Namespace Controllers.Ayudantes
    Public Class ContextoSolicitud
        Implements IContextoSolicitud
        ''' <summary>
        ''' Property key under which Web API hosted in ASP.NET stores the HttpContextWrapper.
        ''' </summary>
        Private Const HttpContextKeyName As String = "MS_HttpContext"

        Private Property Controlador() As ApiController

        Public Sub New(controller As ApiController)
            Me.Controlador = controller
        End Sub


        ''' <summary>
        ''' The header name is the enum member's name; a repeated header yields only its first
        ''' value, and a missing one yields String.Empty rather than Nothing.
        ''' </summary>
        Public Function GetHeader(header As Entidades.Headers) As String Implements IContextoSolicitud.GetHeader
            If Controlador.Request.Headers.Contains(header.ToString) Then
                Return Controlador.Request.Headers.GetValues(header.ToString).First
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' A missing header, or one that is not a whole number in the Long range, gives Nothing.
        ''' </summary>
        Public Function GetHeaderNumber(header As Entidades.Headers) As Long? Implements IContextoSolicitud.GetHeaderNumber
            Dim valor As String = GetHeader(header)
            Dim numero As Long
            ' For example, "42" gives 42, while "", "4.2" or a value past Long.MaxValue give
            ' Nothing.
            If Long.TryParse(valor, numero) Then
                Return numero
            End If
            Return Nothing
        End Function

        Public Function Metodo() As String Implements IContextoSolicitud.Metodo
            Return Controlador.Request.Method.Method
        End Function

        Public Function RequestURI() As String Implements IContextoSolicitud.RequestURI
            Return Controlador.Request.RequestUri.ToString
        End Function

        ''' <summary>
        ''' Tries three sources in order: the ASP.NET context wrapper, the WCF remote endpoint
        ''' property, then HttpContext.Current, returning Nothing if none is present.
        ''' </summary>
        Public Function Solicitante() As String Implements IContextoSolicitud.Solicitante
            If Controlador.Request.Properties.ContainsKey(HttpContextKeyName) Then
                Dim ctx = Controlador.Request.Properties(HttpContextKeyName)
                If ctx IsNot Nothing AndAlso TypeOf ctx Is HttpContextWrapper Then
                    Return DirectCast(ctx, HttpContextWrapper).Request.UserHostAddress.ToString
                End If
            End If

            If Controlador.Request.Properties.ContainsKey(RemoteEndpointMessageProperty.Name) Then
                Dim prop = Controlador.Request.Properties(RemoteEndpointMessageProperty.Name)
                If prop IsNot Nothing AndAlso TypeOf prop Is RemoteEndpointMessageProperty Then
                    Dim endpoint = DirectCast(prop, RemoteEndpointMessageProperty)
                    ' Only the address is returned; the endpoint's port is dropped.
                    Return endpoint.Address.ToString
                End If
            End If

            If HttpContext.Current IsNot Nothing Then
                Return HttpContext.Current.Request.UserHostAddress
            End If

            Return Nothing
        End Function

    End Class
End Namespace
