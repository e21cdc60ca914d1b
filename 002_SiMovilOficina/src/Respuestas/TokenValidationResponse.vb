' Error response for token failures whose message is the text that GetEnumString yields for the
' code.
Imports SiMovil.Oficina.Entidades.Extensions

Namespace Respuestas
    Public Class TokenValidationResponse
        Inherits ErrorResponse

        Public Sub New(ex As TokenValidationException)
            Me.New(ex.ErrorType)
        End Sub
        Public Sub New(errorType As ErrorResponseList)
            MyBase.New(errorType, errorType.GetEnumString)
        End Sub

    End Class
End Namespace
