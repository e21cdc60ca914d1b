Imports System.Web.Http
Imports System.Web.Http.Description
Imports SiMovil.Oficina.Controllers.Ayudantes
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Reglas.Seguridad


Namespace Controllers
    ''' <summary>
    ''' Web API controller with one GET action that returns the empresas linked to the validated
    ''' caller token, with errors handled by the inherited EjecutaConControlExcepcion.
    ''' </summary>
    Public Class EmpresaController
        Inherits CommonApiController

        ''' <summary>
        ''' ResponseType only documents the body type for API description, since the method returns
        ''' an IHttpActionResult.
        ''' </summary>
        <ResponseType(GetType(IEnumerable(Of Entidades.Archivos.Empresa)))>
        Public Function [Get]() As IHttpActionResult
            ' Headers are read from the inherited ctx outside the exception wrapper, and the
            ' lambda later uses them.
            Dim encabezados As New ReceivedHeaders(ctx)
            ' The token is validated inside the lambda, so a TokenValidationException becomes a
            ' 401 through EjecutaConControlExcepcion.
            Return EjecutaConControlExcepcion(Function() Me.Ok((New Reglas.Archivos.Empresas).[Get](New LoginEmpresaRegla().ValidaTokenEmpresa(encabezados))))
        End Function

    End Class
End Namespace
