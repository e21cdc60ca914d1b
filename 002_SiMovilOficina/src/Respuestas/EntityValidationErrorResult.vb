' Error response for a failed Entity Framework save, with code EntityValidation (2001), and with
' every validation message as technical detail.
Imports System.Data.Entity.Validation

Namespace Respuestas
    Public Class EntityValidationErrorResult
        Inherits ErrorResponse

        Public Sub New(tabla As String, ex As DbEntityValidationException)
            ' tabla only names the table in the user message.
            MyBase.New(ErrorResponseList.EntityValidation, String.Format("No se pudieron ingresar/actualizar los registro al grabar {0}", tabla), ObtenerMensajesTecnicos(ex), ex)
        End Sub

        ''' <summary>
        ''' Flattens the errors of every failed entity in order. Two entities with two and one
        ''' errors give three messages; with none, the array is empty.
        ''' </summary>
        Private Shared Function ObtenerMensajesTecnicos(ex As DbEntityValidationException) As IEnumerable(Of String)
            Dim mensajes As New List(Of String)
            For Each evr As DbEntityValidationResult In ex.EntityValidationErrors
                For Each ev As DbValidationError In evr.ValidationErrors
                    mensajes.Add(ev.ErrorMessage)
                Next
            Next
            Return mensajes.ToArray
        End Function

    End Class
End Namespace
