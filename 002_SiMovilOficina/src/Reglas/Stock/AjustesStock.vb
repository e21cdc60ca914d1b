Imports System.Data.SqlClient
Imports SiMovil.Oficina.Externals
Imports SiMovil.Oficina.Externals.SIGA.Reglas
Imports SiMovil.Oficina.SqlServer.Stock
Imports SiMovil.Oficina.Entidades.Login
Imports SiMovil.Oficina.Entidades.Stock
Imports SiMovil.Oficina.Reglas.Configuraciones
Imports Brivitia.Datos
Imports SiMovil.Oficina.Entidades.Extensiones
Imports SiMovil.Oficina.Entidades.Extensions

Namespace Reglas.Stock
''' <summary>
''' Records a batch of stock adjustments, runs the SIGA replica over them, and reports how many
''' ended in each state.
''' </summary>
Public Class AjustesStock
    Inherits Base

    Public Sub New()
        MyBase.New(New DataAccess)
    End Sub

    Public Sub New(ByVal accesoDatos As DataAccess)
        MyBase.New(accesoDatos)
    End Sub


    Public Function AjustarStock(ajustesStock As List(Of AjusteStock), token As Token) As AjusteStockResult
        Return _AjustarStock(ajustesStock, token)
    End Function


    ''' <summary>
    ''' Three steps in fixed order: all pages are inserted in one transaction under a new execution
    ''' id, the replica then processes that id, and finally the states are counted over a
    ''' connection.
    ''' </summary>
    Public Function _AjustarStock(ajustesStock As List(Of AjusteStock), token As Token) As AjusteStockResult
        ' Paginar(500) splits the list so that each AjusteStock_I call gets one page rather than
        ' the whole batch.
        Dim paginas = ajustesStock.Paginar(500)
        Dim idEjecucion = EjecutaConTransaccion(Function() _Insertar(paginas, token))

        Dim estadoEjecucionProceso As String = Nothing
        Dim exEjecucionProceso As Exception = Nothing
        ' The replica runs only after EjecutaConTransaccion has returned. A failure there is
        ' captured, not thrown, so the caller still gets the state counts with the error attached.
        Try
            'Ejecutamos la réplica
            Dim rep As New ProductosSucursales(Connector.SIGA(token))
            rep.AjustaStockDesdeSimovilOficina(idEjecucion)
        Catch ex As Exception
            estadoEjecucionProceso = ex.Message
            exEjecucionProceso = ex
        End Try

        Return EjecutaConConexion(Function() ControlaEstados(idEjecucion, estadoEjecucionProceso, exEjecucionProceso))

    End Function

    ''' <summary>
    ''' One Guid ties every page's rows together; the replica and CountEstadosEjecucion later use it
    ''' to find them.
    ''' </summary>
    Public Function _Insertar(paginas As IEnumerable(Of IEnumerable(Of AjusteStock)), token As Token) As Guid
        Dim AjustesStock As New SiMovil.Oficina.SqlServer.Stock.AjustesStock(da)
        Dim idEjecucion As Guid = Guid.NewGuid()
        Dim idSucursal = token.IdSucursal.IfNull(Parametros.GetEstoyAca.IdSucursal)
        paginas.ToList.ForEach(Sub(p) AjustesStock.AjusteStock_I(idEjecucion, idSucursal, p, token.Username))
        Return idEjecucion
    End Function

    Private Function ControlaEstados(idEjecucion As Guid, estadoEjecucionProceso As String, exEjecucionProceso As Exception) As AjusteStockResult
        Dim res = New AjusteStockResult(idEjecucion)
        res.ErrorEjecucionProceso = estadoEjecucionProceso
        res.EjecucionProcesoException = exEjecucionProceso
        Dim AjustesStock As New SiMovil.Oficina.SqlServer.Stock.AjustesStock(da)
        Using dt As DataTable = AjustesStock.CountEstadosEjecucion(idEjecucion)
            dt.AsEnumerable.ToList.ForEach(Sub(drCount)
                                               ' Each count row names a state, and ERROR is passed
                                               ' to StringToEnum as the fallback, so text that does
                                               ' not parse is counted in CantidadFallidos. For
                                               ' example, rows PROCESADO 3 and ERROR 1 give 3
                                               ' successes and 1 failure, and CantidadPendientes is
                                               ' left untouched.
                                               Select Case drCount.Field(Of String)("Estado").StringToEnum(Of EstadosAjusteStock)(EstadosAjusteStock.[ERROR])
                                                   Case EstadosAjusteStock.[ERROR]
                                                       res.CantidadFallidos = drCount.Field(Of Integer)("Cantidad")
                                                   Case EstadosAjusteStock.PROCESADO
                                                       res.CantidadExitosos = drCount.Field(Of Integer)("Cantidad")
                                                   Case EstadosAjusteStock.NUEVO
                                                       res.CantidadPendientes = drCount.Field(Of Integer)("Cantidad")
                                               End Select
                                           End Sub)

        End Using
        Return res
    End Function

End Class
End Namespace
