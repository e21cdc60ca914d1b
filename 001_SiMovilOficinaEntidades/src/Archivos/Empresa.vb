Namespace Archivos

    ''' <summary>
    ''' Empresas.Get builds each Empresa from the parameters of one branch.
    ''' </summary>
    Public Class Empresa
        Implements IEntidad

        Public Property CodigoEmpresa As Long
        Public Property NombreEmpresa As String

    End Class

End Namespace
