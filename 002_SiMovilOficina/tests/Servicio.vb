Imports System.IO
Imports System.Text
Imports Brivitia.Ayudantes
Imports Brivitia.Datos
Imports Microsoft.AspNet.Identity
Imports SiMovil.Oficina.Entidades

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from the same rows: the branch here (1) with its parameters, a second branch
''' (2) and the user vendedor, whose clave is stored as the hash of secreto.
''' </summary>
Public MustInherit Class PruebaServicio
    ''' <summary>
    ''' One HttpClient serves all tests and sends to the service already listening on local port
    ''' 8080; the tests only send requests to it.
    ''' </summary>
    Private Shared ReadOnly Cliente As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}
    ''' <summary>
    ''' Llamar sends this as the default DeviceId, and the tokens the tests build carry the same
    ''' value, so they match.
    ''' </summary>
    Protected Const Dispositivo As String = "dispositivo-1"

    Protected Sub New()
        ' Server and database names come from text files beside the test binaries; they must be
        ' set on Conexiones before Ejecutar runs, because every DataAccess connects with them.
        Conexiones.Base = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BaseDefecto.txt"))
        Conexiones.Servidor = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Servidor.txt"))
        ' The schema script and the TRUNCATE run on each test's construction, so every test starts
        ' from the same rows; with parallelization disabled, no two tests share the tables at
        ' once.
        Ejecutar(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Esquema.sql")))
        Ejecutar("TRUNCATE sucursales, parametros, usuarios, listasprecios, productos, productosidentificaciones, precios, productossucursales, ajustesstock;
            INSERT INTO sucursales VALUES (1, 'Central', true), (2, 'Norte', false);
            INSERT INTO parametros VALUES (1, 'VERSIONDB', '3.2', 1), (1, 'CODIGOCLIENTESINERGIA', '77', 1), (1, 'NOMBREEMPRESA', 'Empresa Demo', 1),
                (1, 'PRECIOCONIVA', 'False', 1), (1, 'CONSULTARPRECIOSCONIVA', 'True', 1), (1, 'LISTAPRECIOSPREDETERMINADA', '2', 1);
            INSERT INTO usuarios VALUES ('vendedor', 'Vendedor', @p0, false, false);", New PasswordHasher().HashPassword("secreto"))
    End Sub

    Protected Shared Function Ejecutar(sql As String, ParamArray valores As Object()) As DataTable
        ' Each call uses a new DataAccess, so it opens and closes its own connection; the values
        ' bind to @p0, @p1 and so on, in order.
        Return New DataAccess().EjecutarConsulta(sql, valores)
    End Function

    Protected Shared Function Llamar(metodo As String, ruta As String, Optional cuerpo As HttpContent = Nothing, Optional token As String = Nothing, Optional deviceId As String = Dispositivo) As (Estado As HttpStatusCode, Cuerpo As JToken, Respuesta As HttpResponseMessage)
        ' DeviceId is always sent, and Token only when one is given; the send blocks on Result.
        Using solicitud As New HttpRequestMessage(New HttpMethod(metodo), ruta) With {.Content = cuerpo}
            If token IsNot Nothing Then solicitud.Headers.TryAddWithoutValidation("Token", token)
            solicitud.Headers.TryAddWithoutValidation("DeviceId", deviceId)
            Dim respuesta = Cliente.SendAsync(solicitud).Result
            Dim texto = respuesta.Content.ReadAsStringAsync().Result
            ' An empty body gives a Cuerpo of Nothing; any other text is parsed as JSON.
            Return (respuesta.StatusCode, If(texto = "", Nothing, JToken.Parse(texto)), respuesta)
        End Using
    End Function

    Protected Shared Function Json(texto As String) As HttpContent
        Return New StringContent(texto, Encoding.UTF8, "application/json")
    End Function

    ''' <summary>
    ''' A company token for the company 77, as POST api/login/authenticateqr issues it.
    ''' </summary>
    Protected Shared Function TokenDeEmpresa(Optional idSucursal As Integer? = Nothing) As String
        ' Without an argument, IdSucursal stays empty, which the service resolves to branch 1, as
        ' LoginTests checks.
        Return New TokenEmpresa With {.IdToken = Guid.NewGuid().ToString(), .CodigoEmpresa = 77, .IdSucursal = idSucursal, .FechaToken = DateTime.Now}.ToString()
    End Function

    ''' <summary>
    ''' The user token of vendedor on this device, from POST api/login/authenticate.
    ''' </summary>
    Protected Shared Function IniciarSesion() As String
        ' Depends on the seeded vendedor row and a company token without a branch, so the session
        ' belongs to company 77.
        Return Llamar("POST", "api/login/authenticate", Json("{""Username"": ""vendedor"", ""Password"": ""secreto""}"), TokenDeEmpresa()).Cuerpo("Token").ToString()
    End Function
End Class
