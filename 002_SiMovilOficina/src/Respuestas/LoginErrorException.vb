' Exception for login failures whose ErrorType is always LoginError (405), whatever the message.
Namespace Respuestas
    Public Class LoginErrorException
        Inherits Exception

        Public Sub New(mensaje As String)
            MyBase.New(mensaje)
            _errorType = ErrorResponseList.LoginError
        End Sub

        Private _errorType As ErrorResponseList
        Public ReadOnly Property ErrorType As ErrorResponseList
            Get
                Return _errorType
            End Get
        End Property

    End Class
End Namespace
