Imports System.IO
Imports System.Reflection

''' <summary>
''' Runs against the live service on every test, checking the version endpoint and the OAuth token
''' endpoint; the version test reads the built service assembly from the disk.
''' </summary>
Public Class GeneralTests
    Inherits PruebaServicio

    <Fact>
    Public Sub Version_DaLaVersionDelEnsambladoYLaDeLaBase()
        Dim r = Llamar("GET", "api/Version")

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        ' The expected API version is read from the service's built assembly, four directories
        ' above the test output folder, so the test follows whatever version that build carries.
        Dim dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "bin", "SiMovilOficina.dll")
        Assert.Equal(AssemblyName.GetAssemblyName(dll).Version.ToString(), r.Cuerpo("VersionAPI").ToString())
        ' 3.2 is the VERSIONDB parameter the base class seeds for branch 1, so VersionDB comes
        ' from the database, not from the assembly.
        Assert.Equal("3.2", r.Cuerpo("VersionDB").ToString())
    End Sub

    <Fact>
    Public Sub Token_DaUnTokenBearerYLaCookieSoloConLaClaveDelUsuario()
        Dim r = Llamar("POST", "Token", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"grant_type", "password"}, {"username", "vendedor"}, {"password", "secreto"}}))

        Assert.Equal(HttpStatusCode.OK, r.Estado)
        Assert.False(String.IsNullOrEmpty(r.Cuerpo("access_token").ToString()))
        Assert.Equal("bearer", r.Cuerpo("token_type").ToString())
        Assert.Equal("vendedor", r.Cuerpo("userName").ToString())
        ' A successful grant also sets a cookie, so some Set-Cookie header must begin with the
        ' .AspNet.Cookies name.
        Assert.Contains(r.Respuesta.Headers.GetValues("Set-Cookie"), Function(c) c.StartsWith(".AspNet.Cookies="))

        r = Llamar("POST", "Token", New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"grant_type", "password"}, {"username", "vendedor"}, {"password", "otra"}}))
        ' A wrong password yields 400 with the OAuth error invalid_grant, not 401.
        Assert.Equal(HttpStatusCode.BadRequest, r.Estado)
        Assert.Equal("invalid_grant", r.Cuerpo("error").ToString())
    End Sub
End Class
