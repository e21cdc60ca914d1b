Namespace My

    Partial Friend Class MyApplication
        Private Shared ReadOnly _log As New Logging.Log()

        ''' <summary>
        ''' One log for every thread. Each thread has its own My.Application, and under Mono each
        ''' Log opens the same log file for itself, which a second Log then cannot open.
        ''' </summary>
        Public Shadows ReadOnly Property Log As Logging.Log
            Get
                Return _log
            End Get
        End Property
    End Class

End Namespace
