' Exception that carries only a token error code; no message is passed to the base exception.
Namespace Respuestas
    Public Class TokenValidationException
        Inherits Exception

        Public Sub New(errorType As ErrorResponseList)
            _errorType = errorType
        End Sub
        Private _errorType As ErrorResponseList
        Public ReadOnly Property ErrorType As ErrorResponseList
            Get
                Return _errorType
            End Get
        End Property
    End Class
End Namespace
