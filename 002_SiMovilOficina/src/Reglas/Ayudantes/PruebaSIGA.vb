Imports Brivitia.Ayudantes
Imports SiMovil.Oficina.Entidades.Extensiones
Imports SiMovil.Oficina.Reglas
Imports SiMovil.Oficina.Reglas.Seguridad

Namespace Reglas.Ayudantes
''' <summary>
''' Sólo para cosas de testing
''' </summary>
Public Class PruebaSIGA


    ''' <summary>
    ''' Shared by all instances, so the external assembly is loaded and initialized once per
    ''' process; the lock keeps concurrent first calls from both initializing it.
    ''' </summary>
    Private Shared _assemblySIGA As System.Reflection.Assembly
    Private Shared ReadOnly _bloqueo As New Object

    ''' <summary>
    ''' The first call loads the assembly from a fixed path and calls InicializaAplicacion with
    ''' command-line style arguments: server and database from Conexiones, branch 1, and the user
    ''' admin with the Clave read by Usuarios.GetUno.
    ''' </summary>
    Public Function Conectar() As Object
        SyncLock _bloqueo
        If _assemblySIGA Is Nothing Then
            Dim assemblySIGA = System.Reflection.Assembly.LoadFrom("c:\Brivitia\SiGA\ProgramasTesting\Brivitia.Reglas.dll")

            Dim tipoDesat As Type = assemblySIGA.[GetType]("Brivitia.Reglas.Desatendidos")
            Dim desat As Object = Activator.CreateInstance(tipoDesat)
            Dim metodoConexion As System.Reflection.MethodInfo = tipoDesat.GetMethod("InicializaAplicacion")
            Dim idusuario As String = "admin"
            Dim usuario = New Usuarios().GetUno(idusuario)
            metodoConexion.Invoke(desat, New Object() {New String() {"", "--servidor", Conexiones.Servidor, "--base", Conexiones.Base, "--idsucursal", "1", "--usuario", idusuario, "--contrasena", usuario.Clave}})
            ' It is cached only after initialization returns, so a failure leaves it Nothing and
            ' the next call tries again.
            _assemblySIGA = assemblySIGA
        End If
        End SyncLock
        ' Outside the lock, every call creates a new Categorias and returns whatever GetTodas
        ' gives, typed as Object.
        Dim tipo As Type = _assemblySIGA.[GetType]("Brivitia.Reglas.Categorias")
        Dim categorias = Activator.CreateInstance(tipo)
        Return tipo.GetMethod("GetTodas").Invoke(categorias, Nothing)
    End Function

End Class
End Namespace
