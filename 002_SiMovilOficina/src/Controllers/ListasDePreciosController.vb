' Serves price lists one page at a time through the shared exception wrapper, optionally
' compressed.
Imports System.Web.Http
Imports System.Web.Http.Description
Imports SiMovil.Oficina.Controllers.Ayudantes
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Reglas.Precios
Imports SiMovil.Oficina.Reglas.Seguridad


Namespace Controllers
    Public Class ListasDePreciosController
        Inherits CommonApiController
        ' GET: api/ListasDePrecios
        <ResponseType(GetType(IEnumerable(Of Entidades.Precios.ListaDePrecios)))>
        Public Function [Get](Optional page As Integer = 0, Optional pageSize As Integer = 300, Optional binary As Boolean = False) As IHttpActionResult
            Dim encabezados As New ReceivedHeaders(ctx)
            ' The token is validated inside the lambda, so a TokenValidationException becomes a
            ' 401 through EjecutaConControlExcepcion; page and pageSize default to 0 and 300.
            Return EjecutaConControlExcepcion(Function() EjecutarComprimiendo(Function() (New ListasDePrecios).GetTodas(New LoginRegla().ValidaToken(encabezados), page, pageSize), binary))
        End Function
    End Class
End Namespace
