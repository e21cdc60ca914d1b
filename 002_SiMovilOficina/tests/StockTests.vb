''' <summary>
''' Checks POST api/Stock end to end: product P1 is seeded with stock 10 in branch 1, and one
''' adjustment for it and one for an unknown product are posted, with one success and one failure
''' expected. The run's ajustesstock rows must record branch 1 and vendedor, P1's stock must rise to
''' 10 + 2.5 = 12.5, and a request with the token otro is refused with 401.
''' </summary>
Public Class StockTests
    Inherits PruebaServicio

    <Fact>
    Public Sub Stock_AjustaLosProductosDeLaSucursalYFallaLosDemas()
        Ejecutar("INSERT INTO productos VALUES ('P1', 'Yerba Mate', '779001', 1, 'Marca A', 2, 'Almacen', 1, 'Pesos', 21);
            INSERT INTO productossucursales VALUES ('P1', 1, 10)")
        Dim token = IniciarSesion()

        Dim r = Llamar("POST", "api/Stock", Json("[{""IdProducto"": ""P1"", ""Cantidad"": 2.5}, {""IdProducto"": ""NOEXISTE"", ""Cantidad"": 1}]"), token)

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        Assert.Equal(1, CInt(r.Cuerpo("CantidadExitosos")))
        Assert.Equal(1, CInt(r.Cuerpo("CantidadFallidos")))
        Assert.Equal(0, CInt(r.Cuerpo("CantidadPendientes")))
        Assert.Equal(JTokenType.Null, r.Cuerpo("ErrorEjecucionProceso").Type)
        Dim filas = Ejecutar("SELECT DISTINCT idsucursal, usuario FROM ajustesstock WHERE idejecucion = @p0", Guid.Parse(r.Cuerpo("IdEjecucion").ToString()))
        Assert.Equal({1, "vendedor"}, filas.Rows.Cast(Of DataRow).Single().ItemArray)
        Assert.Equal(12.5D, CDec(Llamar("GET", "api/Productos", token:=token).Cuerpo.Single()("Stock")))

        Assert.Equal(HttpStatusCode.Unauthorized, Llamar("POST", "api/Stock", Json("[]"), "otro").Estado)
    End Sub
End Class
