' Enumerations for product search fields, audit operations and stock adjustment states.
Namespace Archivos
    ''' <summary>
    ''' Values are powers of two so they combine with Or: IdProducto Or CodigoBarra gives 3, and
    ''' None is 0.
    ''' </summary>
    <Flags>
    Public Enum ProductosCamposBusquedas
        None = 0
        IdProducto = 1
        CodigoBarra = 2
        Identificaciones = 4
        NombreProducto = 8
    End Enum
End Namespace

Namespace Comunes
    Public Enum OperacionesAuditorias
        Alta
        Baja
        Modificacion
        Correccion
        Inactivar
    End Enum
End Namespace

Namespace Stock
    Public Enum EstadosAjusteStock
        NUEVO
        [ERROR]
        PROCESADO
    End Enum
End Namespace
