Imports Microsoft.AspNet.Identity
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Login

Public Class LoginTests
    Inherits PruebaServicio

    <Fact>
    Public Sub DemoQR_DaElQRDeLaSucursalAca()
        Dim r = Llamar("GET", "api/login/demoqr")

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        ' The body is the QR as a string; parsing it gives branch 1 and company 77, the
        ' CODIGOCLIENTESINERGIA value the base class seeds.
        Dim qr = QRRequest.Parse(r.Cuerpo.ToString())
        Assert.Equal(1, qr.IdSucursal)
        Assert.Equal(77L, qr.CodigoEmpresa)
    End Sub

    <Fact>
    Public Sub AuthenticateQR_DaElTokenDeLaEmpresaDelQR()
        Dim qr As New QRRequest With {.URLProduccion = "http://localhost/prod", .IdSucursal = 2, .CodigoEmpresa = 5}
        ' The QR travels serialized as text inside the JSON property QR; the reply returns it as
        ' an object, so URLProduccion is read as a nested field.
        Dim r = Llamar("POST", "api/login/authenticateqr", Json(New JObject From {{"QR", qr.ToString()}}.ToString()))

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        ' The company token keeps the QR's branch 2 and company 5 exactly, even though both differ
        ' from the local ones.
        Dim token = TokenEmpresa.Parse(r.Cuerpo("Token").ToString())
        Assert.Equal(2, token.IdSucursal)
        Assert.Equal(5L, token.CodigoEmpresa)
        Assert.Equal("http://localhost/prod", r.Cuerpo("QR")("URLProduccion").ToString())

        ' A QR without branch or company takes the branch here and its code.
        r = Llamar("POST", "api/login/authenticateqr", Json(New JObject From {{"QR", New QRRequest().ToString()}}.ToString()))
        token = TokenEmpresa.Parse(r.Cuerpo("Token").ToString())
        Assert.Equal(1, token.IdSucursal)
        Assert.Equal(77L, token.CodigoEmpresa)

        ' With no body, the reply is 400 with Message QR Null rather than a CodigoError reply.
        r = Llamar("POST", "api/login/authenticateqr")
        Assert.Equal(HttpStatusCode.BadRequest, r.Estado)
        Assert.Equal("QR Null", r.Cuerpo("Message").ToString())
    End Sub

    <Fact>
    Public Sub Authenticate_DaElTokenDelUsuarioSoloConSuClave()
        ' Adds user doble with the last two columns true, where vendedor has false; even its
        ' correct password must not log it in.
        Ejecutar("INSERT INTO usuarios VALUES ('doble', 'Doble', @p0, true, true)", New PasswordHasher().HashPassword("clave"))
        ' The login carries a company token for branch 2, and the user token returned inherits
        ' that branch and company 77 and records the DeviceId header that Llamar sent.
        Dim r = Llamar("POST", "api/login/authenticate", Json("{""Username"": ""vendedor"", ""Password"": ""secreto""}"), TokenDeEmpresa(2))

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        Dim token = Login.Token.Parse(r.Cuerpo("Token").ToString())
        Assert.Equal("vendedor", token.Username)
        Assert.Equal(Dispositivo, token.DeviceId)
        Assert.Equal(2, token.IdSucursal)
        Assert.Equal(77L, token.CodigoEmpresa)
        Assert.Equal(2, r.Cuerpo("Permisos").Count())

        ' A wrong password and an unknown user both give CodigoError 401, so the reply does not
        ' reveal which of the two failed.
        r = Llamar("POST", "api/login/authenticate", Json("{""Username"": ""vendedor"", ""Password"": ""otra""}"), TokenDeEmpresa())
        Assert.Equal(HttpStatusCode.Unauthorized, r.Estado)
        Assert.Equal(401, CInt(r.Cuerpo("CodigoError")))

        r = Llamar("POST", "api/login/authenticate", Json("{""Username"": ""nadie"", ""Password"": ""secreto""}"), TokenDeEmpresa())
        Assert.Equal(401, CInt(r.Cuerpo("CodigoError")))

        ' doble, with its correct password, still gets HTTP 401 but a distinct CodigoError 405 and
        ' a message naming the user.
        r = Llamar("POST", "api/login/authenticate", Json("{""Username"": ""doble"", ""Password"": ""clave""}"), TokenDeEmpresa())
        Assert.Equal(HttpStatusCode.Unauthorized, r.Estado)
        Assert.Equal(405, CInt(r.Cuerpo("CodigoError")))
        Assert.Contains("doble", r.Cuerpo("MensajeError").ToString())

        ' A company token with no login body gives 400 with Message Login Null.
        r = Llamar("POST", "api/login/authenticate", token:=TokenDeEmpresa())
        Assert.Equal(HttpStatusCode.BadRequest, r.Estado)
        Assert.Equal("Login Null", r.Cuerpo("Message").ToString())
    End Sub

    <Fact>
    Public Sub Empresa_DaLaEmpresaDeLaSucursalDelToken()
        ' These rows end in 2 where the seed rows end in 1, giving branch 2 its own client code
        ' and name, so the lookup can be seen to follow the token's branch.
        Ejecutar("INSERT INTO parametros VALUES (1, 'CODIGOCLIENTESINERGIA', '88', 2), (1, 'NOMBREEMPRESA', 'Empresa Norte', 2)")

        ' A company token with no branch resolves to branch 1, hence code 77 and Empresa Demo.
        Dim r = Llamar("GET", "api/Empresa", token:=TokenDeEmpresa())
        Assert.Equal(HttpStatusCode.OK, r.Estado)
        Assert.Equal(77L, CLng(r.Cuerpo(0)("CodigoEmpresa")))
        Assert.Equal("Empresa Demo", r.Cuerpo(0)("NombreEmpresa").ToString())

        r = Llamar("GET", "api/Empresa", token:=TokenDeEmpresa(2))
        Assert.Equal("Empresa Norte", r.Cuerpo(0)("NombreEmpresa").ToString())

        ' A missing token and a token with one changed character both get 401 with CodigoError 402
        ' and Token Invalido.
        For Each token In {Nothing, Alterar(TokenDeEmpresa())}
            r = Llamar("GET", "api/Empresa", token:=token)
            Assert.Equal(HttpStatusCode.Unauthorized, r.Estado)
            Assert.Equal(402, CInt(r.Cuerpo("CodigoError")))
            Assert.Equal("Token Invalido", r.Cuerpo("MensajeError").ToString())
        Next
    End Sub

    <Fact>
    Public Sub TokenDeUsuario_SeRechazaAlteradoVencidoODeOtroDispositivo()
        Dim valido = IniciarSesion()
        Assert.Equal(HttpStatusCode.OK, Llamar("GET", "api/ListasDePrecios", token:=valido).Estado)

        Dim r = Llamar("GET", "api/ListasDePrecios", token:=Alterar(valido))
        Assert.Equal(HttpStatusCode.Unauthorized, r.Estado)
        Assert.Equal(402, CInt(r.Cuerpo("CodigoError")))

        ' Valid until the midnight that ends the day after its issue (VencimientoToken_DiasDesdeMedianoche = 1).
        Assert.Equal(HttpStatusCode.OK, Llamar("GET", "api/ListasDePrecios", token:=TokenDeUsuario(DateTime.UtcNow.AddDays(-1))).Estado)
        ' Issued two days back, the token is past its limit and gets code 403, distinct from the
        ' 402 for invalid tokens.
        r = Llamar("GET", "api/ListasDePrecios", token:=TokenDeUsuario(DateTime.UtcNow.AddDays(-2)))
        Assert.Equal(HttpStatusCode.Unauthorized, r.Estado)
        Assert.Equal(403, CInt(r.Cuerpo("CodigoError")))
        Assert.Equal("Token Vencido", r.Cuerpo("MensajeError").ToString())

        ' The same valid token sent under another DeviceId header is refused with 402, like a
        ' tampered one.
        r = Llamar("GET", "api/ListasDePrecios", token:=valido, deviceId:="otro-dispositivo")
        Assert.Equal(HttpStatusCode.Unauthorized, r.Estado)
        Assert.Equal(402, CInt(r.Cuerpo("CodigoError")))
    End Sub

    ''' <summary>
    ''' Builds a user token directly with a chosen issue time, skipping login, so expiry can be
    ''' tested; it sets no branch and carries the device that Llamar sends by default.
    ''' </summary>
    Private Shared Function TokenDeUsuario(fecha As Date) As String
        Return New Login.Token With {.IdToken = Guid.NewGuid().ToString(), .CodigoEmpresa = 77, .Username = "vendedor", .FechaToken = fecha, .DeviceId = Dispositivo}.ToString()
    End Function

    Private Shared Function Alterar(token As String) As String
        ' Replaces the character at index 20 with A, or with B when it already is A, so the result
        ' always differs in exactly that one character and keeps its length; the token needs at
        ' least 21 characters.
        Return token.Substring(0, 20) & If(token(20) = "A"c, "B", "A") & token.Substring(21)
    End Function
End Class
