Imports SiMovil.Oficina.Reglas.Configuraciones
Imports SiMovil.Oficina.SqlServer.Precios
Imports SiMovil.Oficina.Entidades
Imports SiMovil.Oficina.Entidades.Precios
Imports SiMovil.Oficina.Entidades.Extensiones
Imports SiMovil.Oficina.Entidades.Login
Imports Brivitia.Datos

Namespace Reglas.Precios
''' <summary>
''' Lists the price lists for a branch, one page at a time.
''' </summary>
Public Class ListasDePrecios
    Inherits Base


    Public Sub New()
        MyBase.New(New DataAccess)
    End Sub

    Public Sub New(ByVal accesoDatos As DataAccess)
        MyBase.New(accesoDatos)
    End Sub

    Public Function GetTodas(token As Token, page As Integer, pageSize As Integer) As List(Of ListaDePrecios)
        Dim dt As DataTable
        ' The branch comes from the token, with IfNull falling back to the branch from
        ' GetEstoyAca.
        Dim idSucursal As Integer = token.IdSucursal.IfNull(Parametros.GetEstoyAca.IdSucursal)
        dt = New SiMovil.Oficina.SqlServer.Precios.ListasDePrecios(da).ListasDePrecios_G(idSucursal, page, pageSize)
        ' CargaLista receives the row mapper and a factory that makes a new ListaDePrecios for
        ' each row.
        Return CargaLista(dt, Sub(o, dr) CargarUno(o, dr), Function() New ListaDePrecios)
    End Function

    ''' <summary>
    ''' Field(Of Int32) and Field(Of Boolean) throw on DBNull, so these columns must always be
    ''' filled.
    ''' </summary>
    Private Sub CargarUno(o As ListaDePrecios, dr As DataRow)
        o.IdListaPrecios = dr.Field(Of Int32)(ListaDePrecios.Columnas.IDLISTAPRECIOS.ToString())
        o.NombreListaPrecios = dr.Field(Of String)(ListaDePrecios.Columnas.NOMBRELISTAPRECIOS.ToString())
        o.Predeterminada = dr.Field(Of Boolean)(ListaDePrecios.Columnas.PREDETERMINADA.ToString())
    End Sub

End Class
End Namespace
