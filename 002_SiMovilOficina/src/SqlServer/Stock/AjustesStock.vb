Imports SiMovil.Oficina.Entidades.Stock
Imports Brivitia.Datos

Namespace SqlServer.Stock
Public Class AjustesStock
    Private ReadOnly da As DataAccess

    Public Sub New(ByVal accesoDatos As DataAccess)
        da = accesoDatos
    End Sub

    ''' <summary>
    ''' Stores one page of adjustments of the run as NUEVO, in one statement.
    ''' </summary>
    Public Function AjusteStock_I(idEjecucion As Guid, idSucursal As Integer, pagina As IEnumerable(Of AjusteStock), usuario As String) As Integer
        Return da.EjecutarComando("INSERT INTO ajustesstock (idejecucion, idsucursal, idproducto, cantidad, usuario, estado)
            SELECT @p0, @p1, a.idproducto, a.cantidad, @p2, @p3 FROM unnest(@p4::text[], @p5::numeric[]) AS a(idproducto, cantidad)",
            idEjecucion, idSucursal, usuario, EstadosAjusteStock.NUEVO.ToString(), pagina.Select(Function(a) a.IdProducto).ToArray(), pagina.Select(Function(a) a.Cantidad).ToArray())
    End Function

    ''' <summary>
    ''' How many rows of the run stand in each state: columns Estado and Cantidad.
    ''' </summary>
    Public Function CountEstadosEjecucion(idEjecucion As Guid) As DataTable
        Return da.EjecutarConsulta("SELECT estado, count(*)::integer AS cantidad FROM ajustesstock WHERE idejecucion = @p0 GROUP BY estado", idEjecucion)
    End Function
End Class
End Namespace
