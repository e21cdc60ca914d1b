' Stand-in for the maker's data library (Brivitia.Datos): runs SQL on PostgreSQL through Npgsql,
' on the server and database that Conexiones names. The values go in as @p0, @p1 ... in order.
Imports Brivitia.Ayudantes
Imports Npgsql

Namespace Global.Brivitia.Datos
    Public Class DataAccess
        ''' <summary>
        ''' The role that the start command creates for the service.
        ''' </summary>
        Private Const Usuario As String = "simovil"
        Private Const Clave As String = "simovil"

        ''' <summary>
        ''' Set between AbrirConexion and CerrarConexion; without it each call opens its own.
        ''' </summary>
        Private _conexion As NpgsqlConnection
        Private _transaccion As NpgsqlTransaction

        Public Sub AbrirConexion()
            _conexion = Conectar()
        End Sub

        Public Sub CerrarConexion()
            _conexion.Dispose()
            _conexion = Nothing
        End Sub

        Public Sub IniciarTransaccion()
            _transaccion = _conexion.BeginTransaction()
        End Sub

        Public Sub ConfirmarTransaccion()
            _transaccion.Commit()
            _transaccion = Nothing
        End Sub

        Public Sub DeshacerTransaccion()
            _transaccion.Rollback()
            _transaccion = Nothing
        End Sub

        Public Function EjecutarConsulta(sql As String, ParamArray valores As Object()) As DataTable
            Dim tabla As New DataTable
            Ejecutar(sql, valores, Sub(cmd)
                                       Using adaptador As New NpgsqlDataAdapter(cmd)
                                           adaptador.Fill(tabla)
                                       End Using
                                   End Sub)
            Return tabla
        End Function

        Public Function EjecutarComando(sql As String, ParamArray valores As Object()) As Integer
            Dim filas As Integer
            Ejecutar(sql, valores, Sub(cmd) filas = cmd.ExecuteNonQuery())
            Return filas
        End Function

        Private Sub Ejecutar(sql As String, valores As Object(), accion As Action(Of NpgsqlCommand))
            Dim conexion = If(_conexion, Conectar())
            Try
                Using cmd As New NpgsqlCommand(sql, conexion, _transaccion)
                    For i = 0 To valores.Length - 1
                        cmd.Parameters.AddWithValue("p" & i, If(valores(i), DBNull.Value))
                    Next
                    accion(cmd)
                End Using
            Finally
                If conexion IsNot _conexion Then conexion.Dispose()
            End Try
        End Sub

        Private Shared Function Conectar() As NpgsqlConnection
            Dim conexion As New NpgsqlConnection(New NpgsqlConnectionStringBuilder With {.Host = Conexiones.Servidor, .Database = Conexiones.Base, .Username = Usuario, .Password = Clave}.ConnectionString)
            conexion.Open()
            Return conexion
        End Function
    End Class
End Namespace
