Imports SiMovil.Oficina.Entidades
Imports Brivitia.Datos

Namespace Reglas
''' <summary>
''' Base of the rules: holds the data access and turns query rows into entities.
''' </summary>
Public MustInherit Class Base

    Public Enum AccionesSiNoExisteRegistro
        Excepcion
        Nulo
    End Enum

    Protected da As DataAccess

    Public Sub New(ByVal accesoDatos As DataAccess)
        da = accesoDatos
    End Sub

    Protected Function CargaLista(Of T As IEntidad)(dt As DataTable, cargar As Action(Of T, DataRow), crear As Func(Of T)) As List(Of T)
        Return dt.AsEnumerable.Select(Function(dr) CargaUno(dr, cargar, crear)).ToList()
    End Function

    ''' <summary>
    ''' Loads the first row. With no row, Excepcion throws with the message that mensaje gives and
    ''' Nulo returns Nothing.
    ''' </summary>
    Protected Function CargaEntidad(Of T As IEntidad)(dt As DataTable, cargar As Action(Of T, DataRow), crear As Func(Of T), accion As AccionesSiNoExisteRegistro, mensaje As Func(Of String)) As T
        If dt.Rows.Count > 0 Then Return CargaUno(dt.Rows(0), cargar, crear)
        If accion = AccionesSiNoExisteRegistro.Excepcion Then Throw New Exception(mensaje())
        Return Nothing
    End Function

    Private Function CargaUno(Of T)(dr As DataRow, cargar As Action(Of T, DataRow), crear As Func(Of T)) As T
        Dim o = crear()
        cargar(o, dr)
        Return o
    End Function

    ''' <summary>
    ''' Runs funcion in one transaction: committed when it ends, rolled back when it throws.
    ''' </summary>
    Protected Function EjecutaConTransaccion(Of T)(funcion As Func(Of T)) As T
        Return EjecutaConConexion(Function()
                                      da.IniciarTransaccion()
                                      Try
                                          Dim resultado = funcion()
                                          da.ConfirmarTransaccion()
                                          Return resultado
                                      Catch
                                          da.DeshacerTransaccion()
                                          Throw
                                      End Try
                                  End Function)
    End Function

    ''' <summary>
    ''' Runs funcion with one connection open for every query it makes.
    ''' </summary>
    Protected Function EjecutaConConexion(Of T)(funcion As Func(Of T)) As T
        da.AbrirConexion()
        Try
            Return funcion()
        Finally
            da.CerrarConexion()
        End Try
    End Function

End Class
End Namespace
