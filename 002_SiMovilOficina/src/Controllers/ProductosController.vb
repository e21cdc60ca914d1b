Imports System.Web.Http
Imports System.Web.Http.Description
Imports SiMovil.Oficina.Controllers.Ayudantes
Imports SiMovil.Oficina.Entidades

Namespace Controllers
    ''' <summary>
    ''' Every query parameter is optional, with defaults of an empty valorBusqueda, campoBusqueda
    ''' None, null idSucursal and idListaPrecios, page 0 and pageSize 300. These values go unchanged
    ''' to GetTodos, while binary goes only to EjecutarComprimiendo.
    ''' </summary>
    Public Class ProductosController
        Inherits CommonApiController
        ' GET: api/Productos
        <ResponseType(GetType(IEnumerable(Of Entidades.Archivos.Producto)))>
        Public Function [Get](Optional valorBusqueda As String = "", Optional campoBusqueda As Entidades.Archivos.ProductosCamposBusquedas = Entidades.Archivos.ProductosCamposBusquedas.None, Optional idSucursal As Integer? = Nothing, Optional idListaPrecios As Integer? = Nothing, Optional page As Integer = 0, Optional pageSize As Integer = 300, Optional binary As Boolean = False) As IHttpActionResult
            ' EjecutarComprimiendo is nested inside EjecutaConControlExcepcion, so anything it
            ' throws goes through the same exception mapping. Reading the headers here happens
            ' outside that wrapper.
            Dim encabezados As New ReceivedHeaders(ctx)
            ' The token is validated inside the handler before GetTodos runs, so token failures
            ' become 401 and database errors are mapped.
            Return EjecutaConControlExcepcion(Function() EjecutarComprimiendo(Function() (New Reglas.Archivos.Productos).GetTodos(valorBusqueda, campoBusqueda, idSucursal, idListaPrecios, New Reglas.Seguridad.LoginRegla().ValidaToken(encabezados), page, pageSize), binary))
        End Function
    End Class
End Namespace
