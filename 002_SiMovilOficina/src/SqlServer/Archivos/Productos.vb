Imports SiMovil.Oficina.Entidades.Archivos
Imports Brivitia.Datos

Namespace SqlServer.Archivos
''' <summary>
''' Reads the catalogue of one branch with prices from one list; the SQL is PostgreSQL (LATERAL,
''' strpos, ::text).
''' </summary>
Public Class Productos
    Private ReadOnly da As DataAccess

    Public Sub New(ByVal accesoDatos As DataAccess)
        da = accesoDatos
    End Sub

    ''' <summary>
    ''' Page page (from 0) of pageSize products that the branch stocks, priced from the list.
    ''' precioConIVA tells whether the list's prices include IVA; consultarPreciosConIVA which of
    ''' the two is PrecioVenta. valorBusqueda is sought in each field that campoBusqueda selects.
    ''' </summary>
    Public Function Productos_G(idSucursal As Integer, idListaPrecios As Integer, valorBusqueda As String, campoBusqueda As ProductosCamposBusquedas, precioConIVA As Boolean, consultarPreciosConIVA As Boolean, page As Integer, pageSize As Integer) As DataTable
        ' @p0 to @p7 follow the arguments in order. With @p4 the stored price includes IVA, so
        ' price 100 with alicuota 21 gives 100 with IVA and round(100 / 1.21, 2) = 82.64 without
        ' it; otherwise 100 is the price without IVA and 121 the price with it. @p3 is a bit mask
        ' whose set bits are ORed: 1 is an exact id, 2 an exact barcode, 4 an exact alternate
        ' identification, and 8 a case-insensitive name substring. For example, 9 matches an exact
        ' id or a name substring, and 0 ignores @p2. Only products listed for the branch come
        ' back, paged by OFFSET page * pageSize.
        Return da.EjecutarConsulta("SELECT p.idproducto, p.nombreproducto, p.idmarca, p.nombremarca, p.idrubro, p.nombrerubro,
                s.idsucursal, s.nombresucursal, p.codigodebarras, p.idmoneda, p.nombremoneda, p.alicuota, ps.stock,
                pr.fechaactualizacion, v.precioventaconiva, v.precioventasiniva,
                CASE WHEN @p5 THEN v.precioventaconiva ELSE v.precioventasiniva END AS precioventa
            FROM productos p
            JOIN productossucursales ps ON ps.idproducto = p.idproducto AND ps.idsucursal = @p0
            JOIN sucursales s ON s.idsucursal = ps.idsucursal
            LEFT JOIN precios pr ON pr.idproducto = p.idproducto AND pr.idlistaprecios = @p1
            CROSS JOIN LATERAL (SELECT
                CASE WHEN @p4 THEN coalesce(pr.precio, 0) ELSE round(coalesce(pr.precio, 0) * (1 + p.alicuota / 100), 2) END AS precioventaconiva,
                CASE WHEN @p4 THEN round(coalesce(pr.precio, 0) / (1 + p.alicuota / 100), 2) ELSE coalesce(pr.precio, 0) END AS precioventasiniva) v
            WHERE @p3 = 0
               OR ((@p3 & 1) <> 0 AND p.idproducto = @p2)
               OR ((@p3 & 2) <> 0 AND p.codigodebarras = @p2)
               OR ((@p3 & 4) <> 0 AND EXISTS (SELECT 1 FROM productosidentificaciones i WHERE i.idproducto = p.idproducto AND i.identificacion = @p2))
               OR ((@p3 & 8) <> 0 AND strpos(lower(p.nombreproducto), lower(@p2)) > 0)
            ORDER BY p.idproducto LIMIT @p7 OFFSET @p6 * @p7",
            idSucursal, idListaPrecios, valorBusqueda, CInt(campoBusqueda), precioConIVA, consultarPreciosConIVA, page, pageSize)
    End Function
End Class
End Namespace
