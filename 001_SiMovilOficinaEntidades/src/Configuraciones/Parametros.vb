' Holds company and branch configuration as typed properties, with enums naming the matching
' columns and parameter keys.
Namespace Configuraciones

    Public Class Parametros
        Implements IEntidad

        Public Enum Columnas
            IdEmpresa
            IdParametro
            ValorParametro
            IdSucursal
            NombreSucursal
        End Enum

        ''' <summary>
        ''' Most key names mirror a property below, for example PRECIOCONIVA and PrecioConIVA.
        ''' </summary>
        Public Enum ClavesParametros
            PRECIOCONIVA
            CONSULTARPRECIOSCONIVA
            LISTAPRECIOSPREDETERMINADA
            CODIGOCLIENTESINERGIA
            NOMBREEMPRESA
            VERSIONDB
        End Enum

        ''' <summary>
        ''' Sets the string properties to empty so they are not Nothing after construction; numeric
        ''' and Boolean properties keep their language defaults.
        ''' </summary>
        Public Sub New()
            VersionDB = String.Empty
            NombreEmpresa = String.Empty
            NombreSucursal = String.Empty
        End Sub

        Public Property PrecioConIVA As Boolean
        Public Property ConsultarPreciosConIVA As Boolean
        Public Property ListaPreciosPredeterminada As Integer
        Public Property VersionDB As String
        Public Property CodigoEmpresa As Integer
        Public Property NombreEmpresa As String
        Public Property IdSucursal As Integer
        Public Property NombreSucursal As String
        Public Property IdSucursalEstoyAca As Integer

    End Class

End Namespace
