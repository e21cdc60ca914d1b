' Base class for the API controllers. Each instance gets a ContextoSolicitud bound to itself, and
' its constructor loads connection settings from two text files at the site root into
' Brivitia.Ayudantes.Conexiones before any action runs. Actions pass their work as a lambda to
' EjecutaConControlExcepcion, which logs any exception and maps key violations, entity validation
' errors and token failures to 400 or 401 content, and everything else to a 500.
' EjecutarComprimiendo lets an action return either the plain sequence or its compressed form,
' chosen by a binary flag.
Imports System.Data.Entity.Core
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.Validation
Imports System.Data.SqlClient
Imports System.Web.Http
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Reglas.Ayudantes
Imports SiMovil.Oficina.Respuestas

Namespace Controllers.Ayudantes
    Public Class CommonApiController
        Inherits ApiController

#Region "Propiedades"
        ''' <summary>
        ''' Request context handed to header readers such as ReceivedHeaders and used for client
        ''' address lookups.
        ''' </summary>
        Protected Property ctx As ContextoSolicitud
#End Region

#Region "Constructor"
        Public Sub New()
            ' ctx is assigned before the files are read, so it is already set if CargaConexiones
            ' throws.
            Me.ctx = New ContextoSolicitud(Me)
            CargaConexiones()
        End Sub

        ''' <summary>
        ''' Also called by ApplicationUserManager.Create, whose requests reach no controller.
        ''' </summary>
        Friend Shared Sub CargaConexiones()
            ' Needs a live HttpContext to map the site root; the files are read again every time a
            ' controller is constructed, and BaseSegura receives the same text as Base.
            Brivitia.Ayudantes.Conexiones.Base = System.IO.File.ReadAllText(IO.Path.Combine(Web.HttpContext.Current.Server.MapPath("~"), "BaseDefecto.txt"))
            Brivitia.Ayudantes.Conexiones.BaseSegura = Brivitia.Ayudantes.Conexiones.Base
            Brivitia.Ayudantes.Conexiones.Servidor = System.IO.File.ReadAllText(IO.Path.Combine(Web.HttpContext.Current.Server.MapPath("~"), "Servidor.txt"))
        End Sub
#End Region

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Ejecuta una accion procesando las excepciones. Inserta clase de error en la respuesta en caso de haber.
        ''' </summary>
        ''' <param name="accion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function EjecutaConControlExcepcion(accion As Func(Of System.Web.Http.IHttpActionResult)) As System.Web.Http.IHttpActionResult
            ' Callers that name no table pass an empty string to the error results.
            Return EjecutaConControlExcepcion(String.Empty, accion)
        End Function

        ''' <summary>
        ''' tabla is only used to label PkErrorResult and EntityValidationErrorResult.
        ''' </summary>
        Protected Function EjecutaConControlExcepcion(tabla As String, accion As Func(Of System.Web.Http.IHttpActionResult)) As System.Web.Http.IHttpActionResult
            Try
                ' The inner Try logs every exception (message at Verbose, full text at
                ' Information) and rethrows it, so the outer handlers choose the response after
                ' logging.
                Try
                    Return accion.Invoke()
                Catch ex As Exception
                    My.Application.Log.WriteEntry(ex.Message, TraceEventType.Verbose)
                    My.Application.Log.WriteEntry(ex.ToString, TraceEventType.Information)
                    Throw
                End Try
            Catch ex As DbUpdateException
                ' The SQL error is searched two levels down: DbUpdateException, then
                ' UpdateException, then SqlException. Only a PkViolation number gives a 400 with
                ' PkErrorResult. Every other case falls through to a 500.
                If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is UpdateException Then
                    If ex.InnerException.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException.InnerException Is SqlException Then
                        ' The first SqlError whose Number equals PkViolation returns a 400 at
                        ' once; the remaining errors are not examined.
                        For Each e As SqlError In CType(ex.InnerException.InnerException, SqlException).Errors
                            If e.Number = ErrorResponseList.PkViolation Then
                                Return Content(Net.HttpStatusCode.BadRequest, New PkErrorResult(tabla, e.Message, ex))
                            End If
                        Next
                    End If
                End If
                Return InternalServerError(ex)
            Catch iEx As DbEntityValidationException
                Return Content(Net.HttpStatusCode.BadRequest, New EntityValidationErrorResult(tabla, iEx))
            Catch iEx As TokenValidationException
                Return Content(Net.HttpStatusCode.Unauthorized, New TokenValidationResponse(iEx))
            Catch iEx As Exception
                Return InternalServerError(iEx)
            End Try
        End Function


#Region "Funciones compartidas"
        ''' <summary>
        ''' func is invoked exactly once in either branch; only the binary flag decides whether
        ''' Compresion.Comprimir wraps its result.
        ''' </summary>
        Protected Function EjecutarComprimiendo(func As Func(Of IEnumerable), binary As Boolean) As IHttpActionResult
            If binary Then
                Return Me.Ok(Reglas.Ayudantes.Compresion.Comprimir(func.Invoke))
            Else
                Return Me.Ok(func.Invoke)
            End If
        End Function
#End Region

    End Class
End Namespace
