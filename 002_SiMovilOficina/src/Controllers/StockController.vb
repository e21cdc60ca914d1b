' Applies a batch of stock adjustments for the caller identified by the token, through the shared
' exception wrapper so that key violations and validation errors map to 400.
Imports System.Web.Http
Imports SiMovil.Oficina.Controllers.Ayudantes
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Stock
Imports SiMovil.Oficina.Reglas.Stock

Namespace Controllers
    Public Class StockController
        Inherits CommonApiController

        Public Function Post(<FromBody()> ajustesStock As List(Of AjusteStock), Optional binary As Boolean = False) As System.Web.Http.IHttpActionResult
            Dim encabezados As New ReceivedHeaders(ctx)
            ' Arguments are evaluated left to right, so ValidaToken runs before AjustarStock
            ' starts, and a token failure leaves the stock untouched.
            Return EjecutaConControlExcepcion(Function() Me.Ok(New AjustesStock().AjustarStock(ajustesStock, New Reglas.Seguridad.LoginRegla().ValidaToken(encabezados))))
        End Function
    End Class
End Namespace
