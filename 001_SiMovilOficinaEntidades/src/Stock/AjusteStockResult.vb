' Outcome of one stock adjustment run: success, failure and pending counts, plus error details.
Namespace Stock

    Public Class AjusteStockResult

        Public Property IdEjecucion As Guid
        Public Property CantidadExitosos As Integer
        Public Property CantidadFallidos As Integer
        Public Property CantidadPendientes As Integer
        Public Property ErrorEjecucionProceso As String

        Public Property EjecucionProcesoException As Exception

        ''' <summary>
        ''' Only the run id is set here, so the counts start at zero.
        ''' </summary>
        Public Sub New(idEjecucion As Guid)
            Me.IdEjecucion = idEjecucion
        End Sub

    End Class

End Namespace
