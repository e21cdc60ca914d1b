' A user as the rules load it: its identifier, name, Clave and two Boolean flags.
Namespace Seguridad

    Public Class Usuario
        Implements IEntidad

        ''' <summary>
        ''' Its members match the five properties by name and order.
        ''' </summary>
        Public Enum Columnas
            IdUsuario
            NombreUsuario
            Clave
            UsuarioEsCalidad
            UsuarioEsProduccion
        End Enum

        Public Property IdUsuario As String
        Public Property NombreUsuario As String
        Public Property Clave As String
        Public Property UsuarioEsCalidad As Boolean
        Public Property UsuarioEsProduccion As Boolean

    End Class

End Namespace
