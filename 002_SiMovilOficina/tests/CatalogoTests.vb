Imports System.IO
Imports System.IO.Compression

''' <summary>
''' xUnit builds a new instance for each Fact, so this data is inserted again before every test.
''' </summary>
Public Class CatalogoTests
    Inherits PruebaServicio

    Public Sub New()
        ' Branch 1 stocks P1, P2 and P3, and branch 2 stocks only P1. Only P1 has prices: 100 in
        ' list 2 and 80 in list 1. P2 also answers to ALT-2.
        Ejecutar("INSERT INTO listasprecios VALUES (1, 'Mayorista'), (2, 'Minorista');
            INSERT INTO productos VALUES ('P1', 'Yerba Mate', '779001', 1, 'Marca A', 2, 'Almacen', 1, 'Pesos', 21),
                ('P2', 'Azucar', '779002', 1, 'Marca A', 2, 'Almacen', 1, 'Pesos', 10.5),
                ('P3', 'Mate de calabaza', '779003', 3, 'Marca B', 4, 'Bazar', 1, 'Pesos', 21);
            INSERT INTO productosidentificaciones VALUES ('P2', 'ALT-2');
            INSERT INTO precios VALUES (2, 'P1', 100, '2026-12-01 10:00'), (1, 'P1', 80, NULL);
            INSERT INTO productossucursales VALUES ('P1', 1, 10), ('P2', 1, 5), ('P3', 1, 0), ('P1', 2, 1);")
    End Sub

    <Fact>
    Public Sub ListasDePrecios_DaLaPaginaYMarcaLaPredeterminada()
        Dim token = IniciarSesion()
        ' An offset of 1 with a page of 1 gives list 2 alone. It comes back marked as the default,
        ' so the session's branch names list 2 in LISTAPRECIOSPREDETERMINADA.
        Dim r = Llamar("GET", "api/ListasDePrecios?page=1&pageSize=1", token:=token)

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        Assert.Equal("[{""IdListaPrecios"":2,""NombreListaPrecios"":""Minorista"",""Predeterminada"":true}]", r.Cuerpo.ToString(Newtonsoft.Json.Formatting.None))

        Dim todas = Llamar("GET", "api/ListasDePrecios", token:=token).Cuerpo
        ' Unpaged, list 1 comes first, and it is not the default.
        Assert.False(CBool(todas(0)("Predeterminada")))
        ' binary=true returns the same JSON, gzipped and in Base64.
        Dim binario = Llamar("GET", "api/ListasDePrecios?binary=true", token:=token).Cuerpo
        Using gzip As New GZipStream(New MemoryStream(Convert.FromBase64String(binario.ToString())), CompressionMode.Decompress), lector As New StreamReader(gzip)
            Assert.Equal(todas.ToString(), JToken.Parse(lector.ReadToEnd()).ToString())
        End Using
    End Sub

    <Fact>
    Public Sub Productos_DaLosDeLaSucursalConElPrecioDeLaLista()
        Dim token = IniciarSesion()
        ' Products are ordered by id, so a page of 2 gives P1 and P2. P1's 121 is the default
        ' list's 100 times 1.21, and P2 has no price, so it gets 0.
        Dim r = Llamar("GET", "api/Productos?pageSize=2", token:=token)

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        Assert.Equal({"P1", "P2"}, r.Cuerpo.Select(Function(p) p("IdProducto").ToString()))
        Dim p1 = r.Cuerpo(0)
        Assert.Equal(1, CInt(p1("IdSucursal")))
        Assert.Equal("Central", p1("NombreSucursal").ToString())
        Assert.Equal(121D, CDec(p1("PrecioVenta")))
        Assert.Equal(10D, CDec(p1("Stock")))
        Assert.Equal("2026-12-01 10:00:00", p1("FechaActualizacion").ToString())
        Assert.Equal(0D, CDec(r.Cuerpo(1)("PrecioVenta")))

        ' The second page of size 2 holds only P3.
        Assert.Equal("P3", Llamar("GET", "api/Productos?page=1&pageSize=2", token:=token).Cuerpo.Single()("IdProducto").ToString())
        ' List 1's 80 times 1.21 gives 96.8.
        Assert.Equal(96.8D, CDec(Llamar("GET", "api/Productos?idListaPrecios=1&pageSize=1", token:=token).Cuerpo(0)("PrecioVenta")))
        ' Branch 2 stocks only P1, with its own stock of 1.
        Dim otra = Llamar("GET", "api/Productos?idSucursal=2", token:=token).Cuerpo.Single()
        Assert.Equal(2, CInt(otra("IdSucursal")))
        Assert.Equal(1D, CDec(otra("Stock")))
    End Sub

    <Fact>
    Public Sub Productos_BuscaEnCadaCampoElegido()
        Dim token = IniciarSesion()
        Dim buscar = Function(consulta As String) Llamar("GET", "api/Productos?" & consulta, token:=token).Cuerpo.Select(Function(p) p("IdProducto").ToString()).ToArray()

        ' 9 is id or name: MATE is found without regard to case in 'Yerba Mate' and 'Mate de
        ' calabaza'.
        Assert.Equal({"P1", "P3"}, buscar("valorBusqueda=MATE&campoBusqueda=9"))
        Assert.Equal({"P2"}, buscar("valorBusqueda=P2&campoBusqueda=9"))
        Assert.Equal({"P3"}, buscar("valorBusqueda=779003&campoBusqueda=2"))
        ' The alternate identification must match in full, so ALT finds nothing.
        Assert.Equal({"P2"}, buscar("valorBusqueda=ALT-2&campoBusqueda=4"))
        Assert.Empty(buscar("valorBusqueda=ALT&campoBusqueda=4"))
        ' With no campoBusqueda every product comes back and the value is ignored.
        Assert.Equal({"P1", "P2", "P3"}, buscar("valorBusqueda=MATE"))
    End Sub

    <Fact>
    Public Sub Productos_CalculaLosPreciosConYSinIVASegunLosParametros()
        Dim token = IniciarSesion()
        Dim p1 = Llamar("GET", "api/Productos?pageSize=1", token:=token).Cuerpo(0)
        Assert.Equal({121D, 100D, 121D}, {CDec(p1("PrecioVentaConIVA")), CDec(p1("PrecioVentaSinIVA")), CDec(p1("PrecioVenta"))})

        ' GetParametros reads the table on each call, so the next request already sees these
        ' values. The stored 100 now includes IVA, so without IVA it is round(100 / 1.21, 2) =
        ' 82.64, and PrecioVenta is that price without IVA.
        Ejecutar("UPDATE parametros SET valorparametro = 'True' WHERE idparametro = 'PRECIOCONIVA';
            UPDATE parametros SET valorparametro = 'False' WHERE idparametro = 'CONSULTARPRECIOSCONIVA'")
        p1 = Llamar("GET", "api/Productos?pageSize=1", token:=token).Cuerpo(0)
        Assert.Equal({100D, 82.64D, 82.64D}, {CDec(p1("PrecioVentaConIVA")), CDec(p1("PrecioVentaSinIVA")), CDec(p1("PrecioVenta"))})
    End Sub
End Class
