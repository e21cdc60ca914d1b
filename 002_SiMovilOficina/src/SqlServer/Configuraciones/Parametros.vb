Imports Brivitia.Datos

Namespace SqlServer.Configuraciones
Public Class Parametros
    Private ReadOnly da As DataAccess

    Public Sub New(ByVal accesoDatos As DataAccess)
        da = accesoDatos
    End Sub

    ''' <summary>
    ''' One row for each parameter of the branch, or a single row with no parameter when it has
    ''' none; no row when the branch does not exist.
    ''' </summary>
    Public Function Parametros_G(idSucursal As Integer) As DataTable
        Return da.EjecutarConsulta("SELECT s.idsucursal, s.nombresucursal, p.idempresa, p.idparametro, p.valorparametro
            FROM sucursales s LEFT JOIN parametros p ON p.idsucursal = s.idsucursal
            WHERE s.idsucursal = @p0", idSucursal)
    End Function

    ''' <summary>
    ''' The branch that this server stands in.
    ''' </summary>
    Public Function SucursalEstoyAca_G1() As DataTable
        Return da.EjecutarConsulta("SELECT idsucursal, nombresucursal FROM sucursales WHERE estoyaca")
    End Function
End Class
End Namespace
