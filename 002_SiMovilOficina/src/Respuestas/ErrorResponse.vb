' Defines the numeric error codes and the ErrorResponse object that carries a code, a user
' message, optional technical messages and the causing exception. Every constructor chains down to
' the integer code and message one, so enum codes are stored as their numeric values. Only
' MensajeTecnico can be changed after construction.
Imports System.ComponentModel

Namespace Respuestas
    Public Enum ErrorResponseList
        [ErrorGenerico] = 1
        [ExcepcionNoControlada] = 2

        ''' <summary>
        ''' Only these login and token codes carry Description text; the other members have none.
        ''' </summary>
        <Description("Usuario y/o Contraseña Incorrectos")>
        [InvalidLogin] = 401
        <Description("Token Invalido")>
        TokenInvalido = 402
        <Description("Token Vencido")>
        TokenVencido = 403
        <Description("Login error")>
        LoginError = 405

        EmpresaInvalida = 1001
        DispositivoInvalido = 1002
        NullReference = 1051
        CobranzaNoEncontradaGuid = 1101
        PedidoNoEncontradaGuid = 1201
        SolicitudReservaNoEncontradaGuid = 1301
        PkViolation = 2627
        EntityValidation = 2001

        DispositivoVinculadoOtraEmpresa = 5001
        CantidadDispositivosExcedida = 5002
    End Enum
    Public Class ErrorResponse

        Public Sub New(codigoError As Integer, mensajeError As String)
            Me.CodigoError = codigoError
            Me.MensajeError = mensajeError
        End Sub
        Public Sub New(codigoError As ErrorResponseList, mensajeError As String)
            ' Stores the enum's numeric value: InvalidLogin becomes 401 and EntityValidation
            ' becomes 2001.
            Me.New(Convert.ToInt32(codigoError), mensajeError)
        End Sub
        Public Sub New(codigoError As Integer, mensajeError As String, excepcion As Exception)
            Me.New(codigoError, mensajeError)
            Me.Excepcion = excepcion
        End Sub
        ''' <summary>
        ''' Without this overload, or the single-string one below, MensajeTecnico and Excepcion stay
        ''' Nothing.
        ''' </summary>
        Public Sub New(codigoError As Integer, mensajeError As String, mensajeTecnico As IEnumerable(Of String), excepcion As Exception)
            Me.New(codigoError, mensajeError, excepcion)
            Me.MensajeTecnico = mensajeTecnico
        End Sub
        Public Sub New(codigoError As Integer, mensajeError As String, mensajeTecnico As String, excepcion As Exception)
            ' Wraps one technical message in a one-element array: "x" becomes MensajeTecnico
            ' {"x"}.
            Me.New(codigoError, mensajeError, New String() {mensajeTecnico}, excepcion)
        End Sub

        Private _codigoError As Integer
        Public Property CodigoError As Integer
            Get
                Return _codigoError
            End Get
            Private Set(value As Integer)
                _codigoError = value
            End Set
        End Property

        Private _mensajeError As String
        Public Property MensajeError As String
            Get
                Return _mensajeError
            End Get
            Private Set(value As String)
                _mensajeError = value
            End Set
        End Property

        Private _mensajeTecnico As IEnumerable(Of String)
        ''' <summary>
        ''' Unlike the other properties, this one has a public setter.
        ''' </summary>
        Public Property MensajeTecnico As IEnumerable(Of String)
            Get
                Return _mensajeTecnico
            End Get
            Set(value As IEnumerable(Of String))
                _mensajeTecnico = value
            End Set
        End Property


        Private _excepcion As Exception
        Public Property Excepcion As Exception
            Get
                Return _excepcion
            End Get
            Private Set(value As Exception)
                _excepcion = value
            End Set
        End Property
    End Class
End Namespace
