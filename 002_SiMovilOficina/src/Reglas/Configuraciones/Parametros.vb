Imports SiMovil.Oficina.Entidades.Configuraciones.Parametros
Imports Brivitia.Datos

Namespace Reglas.Configuraciones
''' <summary>
''' Folds a branch's key and value rows into one Parametros entity.
''' </summary>
Public Class Parametros
    Inherits Base

    Public Sub New()
        MyBase.New(New DataAccess)
    End Sub

    Public Sub New(ByVal accesoDatos As DataAccess)
        MyBase.New(accesoDatos)
    End Sub

    ''' <summary>
    ''' The branch's parameters, its IdSucursal and NombreSucursal, and the branch here.
    ''' </summary>
    Public Shared Function GetParametros(ByVal idSucursal As Integer) As Entidades.Configuraciones.Parametros
        Dim regla As New Parametros
        Dim dt As DataTable = New SqlServer.Configuraciones.Parametros(regla.da).Parametros_G(idSucursal)
        ' All rows repeat the branch columns because of the LEFT JOIN, so the first row gives
        ' IdSucursal and NombreSucursal; no row means no such branch, and that throws.
        Dim p = regla.CargaEntidad(dt, Sub(o, dr) CargarSucursal(o, dr), Function() New Entidades.Configuraciones.Parametros, AccionesSiNoExisteRegistro.Excepcion, Function() $"No existe una sucursal con Id: {idSucursal}")
        ' A branch with no parameters gives one row whose IdParametro is null, which matches no
        ' Case. Keys that no Case names are ignored, and a repeated key leaves the value of the
        ' last row.
        For Each dr As DataRow In dt.Rows
            Dim valor = dr.Field(Of String)(Columnas.ValorParametro.ToString())
            Select Case dr.Field(Of String)(Columnas.IdParametro.ToString())
                ' CBool reads texts such as 'True' and 'False', as the tests store them; text that
                ' is not boolean throws InvalidCastException.
                Case ClavesParametros.PRECIOCONIVA.ToString() : p.PrecioConIVA = CBool(valor)
                Case ClavesParametros.CONSULTARPRECIOSCONIVA.ToString() : p.ConsultarPreciosConIVA = CBool(valor)
                Case ClavesParametros.LISTAPRECIOSPREDETERMINADA.ToString() : p.ListaPreciosPredeterminada = CInt(valor)
                ' CInt requires the text to be numeric and within Integer range.
                Case ClavesParametros.CODIGOCLIENTESINERGIA.ToString() : p.CodigoEmpresa = CInt(valor)
                Case ClavesParametros.NOMBREEMPRESA.ToString() : p.NombreEmpresa = valor
                Case ClavesParametros.VERSIONDB.ToString() : p.VersionDB = valor
            End Select
        Next
        ' A second query, which throws when no branch is marked estoyaca, even when the branch
        ' asked for exists.
        p.IdSucursalEstoyAca = GetEstoyAca().IdSucursal
        Return p
    End Function

    ''' <summary>
    ''' The branch that this server stands in, with its IdSucursal and NombreSucursal.
    ''' </summary>
    Public Shared Function GetEstoyAca() As Entidades.Configuraciones.Parametros
        ' With several marked branches the first row wins; with none it throws.
        Dim regla As New Parametros
        Dim dt As DataTable = New SqlServer.Configuraciones.Parametros(regla.da).SucursalEstoyAca_G1()
        Return regla.CargaEntidad(dt, Sub(o, dr) CargarSucursal(o, dr), Function() New Entidades.Configuraciones.Parametros, AccionesSiNoExisteRegistro.Excepcion, Function() "No hay una sucursal marcada como EstoyAca")
    End Function

    ''' <summary>
    ''' Both queries name these columns idsucursal and nombresucursal; the Columnas names differ
    ''' from them only in case.
    ''' </summary>
    Private Shared Sub CargarSucursal(o As Entidades.Configuraciones.Parametros, dr As DataRow)
        o.IdSucursal = dr.Field(Of Integer)(Columnas.IdSucursal.ToString())
        o.NombreSucursal = dr.Field(Of String)(Columnas.NombreSucursal.ToString())
    End Sub
End Class
End Namespace
