' Reports the API assembly version alongside the database version recorded in the parameters for
' the current branch.
Imports System.Web.Http
Imports SiMovil.Oficina.Controllers.Ayudantes
Imports SiMovil.Oficina.Reglas

Namespace Controllers
    Public Class GeneralController
        Inherits CommonApiController

        <Route("api/Version")>
        Public Function GetVersion() As System.Web.Http.IHttpActionResult
            Dim versionBase As String
            ' A failure while reading the parameters puts the exception message in VersionDB, so
            ' this endpoint still answers 200.
            Try
                versionBase = Configuraciones.Parametros.GetParametros(Configuraciones.Parametros.GetEstoyAca.IdSucursal).VersionDB
                ctx.Solicitante()
            Catch ex As Exception
                versionBase = ex.Message
            End Try
            Return Me.Ok(New With {.VersionAPI = My.Application.Info.Version.ToString, .VersionDB = versionBase})
        End Function

    End Class
End Namespace
