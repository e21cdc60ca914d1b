' A price list record holding an id, a name and a default flag, plus an enum naming its columns.
Namespace Precios

    Public Class ListaDePrecios
        Implements IEntidad

        Public Enum Columnas

            IdListaPrecios

            NombreListaPrecios

            Predeterminada
        End Enum

        Public Property IdListaPrecios As Integer
        Public Property NombreListaPrecios As String
        Public Property Predeterminada As Boolean

    End Class

End Namespace
