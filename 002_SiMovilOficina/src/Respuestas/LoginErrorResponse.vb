' Login error response built from a LoginErrorException or from an explicit code and message.
Namespace Respuestas
    Public Class LoginErrorResponse
        Inherits ErrorResponse

        Public Sub New(ex As LoginErrorException)
            ' Takes the exception's code and message unchanged.
            Me.New(ex.ErrorType, ex.Message)
        End Sub

        Public Sub New(errorType As ErrorResponseList, mensaje As String)
            MyBase.New(errorType, mensaje)
        End Sub

    End Class
End Namespace
