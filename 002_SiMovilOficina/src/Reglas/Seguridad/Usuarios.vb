Imports SiMovil.Oficina.Entidades.Extensiones
Imports SiMovil.Oficina.Entidades.Seguridad
Imports SiMovil.Oficina.SqlServer.Seguridad
Imports Brivitia.Datos

Namespace Reglas.Seguridad
''' <summary>
''' Reads a single user, including the Clave column, from the SQL Server data layer.
''' </summary>
Public Class Usuarios
    Inherits Base

    Public Sub New()
        MyBase.New(New DataAccess)
    End Sub

    Public Sub New(ByVal accesoDatos As DataAccess)
        MyBase.New(accesoDatos)
    End Sub

    ''' <summary>
    ''' Default overload: asks CargaEntidad to apply the Excepcion action when no row matches.
    ''' </summary>
    Public Function GetUno(ByVal idUsuario As String) As Usuario
        Return GetUno(idUsuario, AccionesSiNoExisteRegistro.Excepcion)
    End Function
    Public Function GetUno(ByVal idUsuario As String, ByVal accion As AccionesSiNoExisteRegistro) As Usuario
        Dim dt As DataTable = New SiMovil.Oficina.SqlServer.Seguridad.Usuarios(da).Usuarios_G1(idUsuario)
        ' The message is a lambda, so the text naming the missing id is built only if CargaEntidad
        ' calls it.
        Return CargaEntidad(dt, Sub(o, dr) CargarUno(o, dr), Function() New Usuario, accion, Function() $"No existe un usuario con Id: {idUsuario}")
    End Function

    ''' <summary>
    ''' Both flag columns are read as non-nullable Boolean, so a DBNull in either one makes Field
    ''' throw.
    ''' </summary>
    Private Sub CargarUno(o As Usuario, dr As DataRow)
        o.IdUsuario = dr.Field(Of String)(Usuario.Columnas.IDUSUARIO.ToString())
        o.NombreUsuario = dr.Field(Of String)(Usuario.Columnas.NOMBREUSUARIO.ToString())
        o.Clave = dr.Field(Of String)(Usuario.Columnas.CLAVE.ToString())
        o.UsuarioEsCalidad = dr.Field(Of Boolean)(Usuario.Columnas.USUARIOESCALIDAD.ToString())
        o.UsuarioEsProduccion = dr.Field(Of Boolean)(Usuario.Columnas.USUARIOESPRODUCCION.ToString())
    End Sub
End Class
End Namespace
