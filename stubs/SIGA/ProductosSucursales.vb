' Stand-in for the ERP (SIGA), which cannot be had here: it applies a run of stock adjustments to
' the branches' stock in the same database.
Imports Brivitia.Datos

Namespace Global.SiMovil.Oficina.Externals.SIGA.Reglas
    Public Class ProductosSucursales
        Private ReadOnly _connector As Connector

        Public Sub New(connector As Connector)
            _connector = connector
        End Sub

        ''' <summary>
        ''' Each NUEVO row of the run whose product the branch stocks adds its Cantidad to that
        ''' stock and becomes PROCESADO; the other NUEVO rows become ERROR.
        ''' </summary>
        Public Sub AjustaStockDesdeSimovilOficina(idEjecucion As Guid)
            ' One command: PostgreSQL runs both statements in one implicit transaction.
            Call New DataAccess().EjecutarComando("UPDATE productossucursales ps SET stock = ps.stock + a.cantidad
                FROM (SELECT idproducto, idsucursal, sum(cantidad) AS cantidad FROM ajustesstock
                      WHERE idejecucion = @p0 AND estado = 'NUEVO' GROUP BY idproducto, idsucursal) a
                WHERE ps.idproducto = a.idproducto AND ps.idsucursal = a.idsucursal;
                UPDATE ajustesstock a SET estado = CASE WHEN EXISTS (SELECT 1 FROM productossucursales ps
                    WHERE ps.idproducto = a.idproducto AND ps.idsucursal = a.idsucursal) THEN 'PROCESADO' ELSE 'ERROR' END
                WHERE a.idejecucion = @p0 AND a.estado = 'NUEVO'", idEjecucion)
        End Sub
    End Class
End Namespace
