Imports SiMovil.Oficina.Reglas.Configuraciones
Imports SiMovil.Oficina.SqlServer.Archivos
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Archivos
Imports SiMovil.Oficina.Entidades.Extensiones
Imports SiMovil.Oficina.Entidades.Extensions
Imports SiMovil.Oficina.Entidades.Login
Imports Brivitia.Datos

Namespace Reglas.Archivos
''' <summary>
''' Reads the product catalogue for one branch and one price list from the SQL Server data layer and
''' turns each row into a Producto.
''' </summary>
Public Class Productos
    Inherits Base


    Public Sub New()
        MyBase.New(New DataAccess)
    End Sub

    ''' <summary>
    ''' Lets the caller hand in an existing DataAccess so this class can share it with other rule
    ''' classes; the parameterless constructor creates its own.
    ''' </summary>
    Public Sub New(ByVal accesoDatos As DataAccess)
        MyBase.New(accesoDatos)
    End Sub


    ''' <summary>
    ''' Both filters are optional. A missing branch comes from the token, with IfNull falling back
    ''' to GetEstoyAca. A missing price list becomes that branch's ListaPreciosPredeterminada, so
    ''' the branch has to be settled first.
    ''' </summary>
    Public Function GetTodos(ByVal valorBusqueda As String, ByVal campoBusqueda As ProductosCamposBusquedas, ByVal idSucursal As Integer?, ByVal idListaPrecios As Integer?, token As Token, page As Integer, pageSize As Integer) As List(Of Producto)
        If Not idSucursal.HasValue Then
            idSucursal = token.IdSucursal.IfNull(Parametros.GetEstoyAca.IdSucursal)
        End If
        If Not idListaPrecios.HasValue Then
            idListaPrecios = Parametros.GetParametros(idSucursal).ListaPreciosPredeterminada
        End If
        ' The branch parameters also shape the query: PrecioConIVA and ConsultarPreciosConIVA are
        ' read from GetParametros for that branch and passed in along with the paging values.
        Dim dt As DataTable = New SiMovil.Oficina.SqlServer.Archivos.Productos(da).Productos_G(idSucursal.Value, idListaPrecios.Value, valorBusqueda, campoBusqueda, Parametros.GetParametros(idSucursal).PrecioConIVA, Parametros.GetParametros(idSucursal).ConsultarPreciosConIVA, page, pageSize)
        Return CargaLista(dt, Sub(o, dr) CargarUno(o, dr), Function() New Producto)
    End Function

    ''' <summary>
    ''' Copies one row into a Producto by column name. Field(Of T) on a non-nullable type such as
    ''' Int32 or Decimal throws if the column holds DBNull, so only FechaActualizacion tolerates a
    ''' missing value.
    ''' </summary>
    Private Sub CargarUno(o As Producto, dr As DataRow)
        o.IdProducto = dr.Field(Of String)(Producto.Columnas.IDPRODUCTO.ToString())
        o.NombreProducto = dr.Field(Of String)(Producto.Columnas.NOMBREPRODUCTO.ToString())
        o.IdMarca = dr.Field(Of Int32)(Producto.Columnas.IDMARCA.ToString())
        o.NombreMarca = dr.Field(Of String)(Producto.Columnas.NOMBREMARCA.ToString())
        o.IdRubro = dr.Field(Of Int32)(Producto.Columnas.IDRUBRO.ToString())
        o.NombreRubro = dr.Field(Of String)(Producto.Columnas.NOMBRERUBRO.ToString())
        o.IdSucursal = dr.Field(Of Integer)(Producto.Columnas.IDSUCURSAL.ToString())
        o.NombreSucursal = dr.Field(Of String)(Producto.Columnas.NOMBRESUCURSAL.ToString())
        o.PrecioVenta = dr.Field(Of Decimal)(Producto.Columnas.PRECIOVENTA.ToString())
        o.PrecioVentaConIVA = dr.Field(Of Decimal)(Producto.Columnas.PRECIOVENTACONIVA.ToString())
        o.PrecioVentaSinIVA = dr.Field(Of Decimal)(Producto.Columnas.PRECIOVENTASINIVA.ToString())
        ' The nullable date is kept as text produced by ToStringFormatoPropio, not as a DateTime.
        o.FechaActualizacion = dr.Field(Of DateTime?)(Producto.Columnas.FECHAACTUALIZACION.ToString()).ToStringFormatoPropio
        o.CodigoDeBarras = dr.Field(Of String)(Producto.Columnas.CODIGODEBARRAS.ToString())
        o.IdMoneda = dr.Field(Of Int32)(Producto.Columnas.IDMONEDA.ToString())
        o.NombreMoneda = dr.Field(Of String)(Producto.Columnas.NOMBREMONEDA.ToString())
        o.Alicuota = dr.Field(Of Decimal)(Producto.Columnas.ALICUOTA.ToString())
        o.Stock = dr.Field(Of Decimal)(Producto.Columnas.STOCK.ToString())
    End Sub
End Class
End Namespace
