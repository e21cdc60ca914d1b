Imports Brivitia.Datos

Namespace SqlServer.Seguridad
Public Class Usuarios
    Private ReadOnly da As DataAccess

    Public Sub New(ByVal accesoDatos As DataAccess)
        da = accesoDatos
    End Sub

    ''' <summary>
    ''' The row whose idusuario equals idUsuario, or no row; its columns are the Usuario.Columnas
    ''' names in lower case.
    ''' </summary>
    Public Function Usuarios_G1(idUsuario As String) As DataTable
        Return da.EjecutarConsulta("SELECT idusuario, nombreusuario, clave, usuarioescalidad, usuarioesproduccion
            FROM usuarios WHERE idusuario = @p0", idUsuario)
    End Function
End Class
End Namespace
