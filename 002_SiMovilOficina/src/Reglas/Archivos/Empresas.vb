Imports SiMovil.Oficina.Reglas.Configuraciones
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Archivos
Imports SiMovil.Oficina.Entidades.Extensiones
Imports Brivitia.Datos

Namespace Reglas.Archivos
Public Class Empresas
    Inherits Base

    Public Sub New()
        MyBase.New(New DataAccess)
    End Sub

    Public Sub New(ByVal accesoDatos As DataAccess)
        MyBase.New(accesoDatos)
    End Sub

    ''' <summary>
    ''' The company of the token, as the parameters of its branch (the branch here when the token
    ''' has none) give it.
    ''' </summary>
    Public Function [Get](token As TokenEmpresa) As List(Of Empresa)
        Dim p = Parametros.GetParametros(token.IdSucursal.IfNull(Parametros.GetEstoyAca.IdSucursal))
        Return New List(Of Empresa) From {New Empresa With {.CodigoEmpresa = p.CodigoEmpresa, .NombreEmpresa = p.NombreEmpresa}}
    End Function
End Class
End Namespace
