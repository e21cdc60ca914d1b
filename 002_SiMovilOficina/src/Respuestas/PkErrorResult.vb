Namespace Respuestas
    ''' <summary>
    ''' Builds a duplicate-key error response by passing the PkViolation code, a Spanish message
    ''' naming the table, the technical text and the exception to the base class.
    ''' </summary>
    Public Class PkErrorResult
        Inherits ErrorResponse

        ''' <summary>
        ''' A Nothing table name still formats, leaving a blank where the name would be.
        ''' </summary>
        Public Sub New(tabla As String, mensajeTecnico As String, ex As Exception)
            ' The technical text becomes a one-item list.
            MyBase.New(ErrorResponseList.PkViolation, String.Format("Error de clave duplicada para la tabla {0}", tabla), mensajeTecnico, ex)
        End Sub
    End Class
End Namespace
