Imports Brivitia.Datos

Namespace SqlServer.Precios
Public Class ListasDePrecios
    Private ReadOnly da As DataAccess

    Public Sub New(ByVal accesoDatos As DataAccess)
        da = accesoDatos
    End Sub

    ''' <summary>
    ''' Page page (from 0) of pageSize lists; Predeterminada marks the one that the branch's
    ''' LISTAPRECIOSPREDETERMINADA parameter names.
    ''' </summary>
    Public Function ListasDePrecios_G(idSucursal As Integer, page As Integer, pageSize As Integer) As DataTable
        Return da.EjecutarConsulta("SELECT l.idlistaprecios, l.nombrelistaprecios,
                EXISTS (SELECT 1 FROM parametros p WHERE p.idsucursal = @p0 AND p.idparametro = 'LISTAPRECIOSPREDETERMINADA'
                        AND p.valorparametro = l.idlistaprecios::text) AS predeterminada
            FROM listasprecios l ORDER BY l.idlistaprecios LIMIT @p2 OFFSET @p1 * @p2", idSucursal, page, pageSize)
    End Function
End Class
End Namespace
