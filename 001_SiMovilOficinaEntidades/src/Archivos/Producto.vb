Namespace Archivos

    ''' <summary>
    ''' Column names mirror the property names below, one member per property.
    ''' </summary>
    Public Class Producto
        Implements IEntidad

        ''' <summary>
        ''' Productos_G selects one column for each member, named as the member in lower case, all
        ''' seventeen of them.
        ''' </summary>
        Public Enum Columnas
            IdProducto
            NombreProducto
            IdMarca
            NombreMarca
            IdRubro
            NombreRubro
            IdSucursal
            NombreSucursal
            PrecioVenta
            PrecioVentaConIVA
            PrecioVentaSinIVA
            FechaActualizacion
            CodigoDeBarras
            IdMoneda
            NombreMoneda
            Alicuota
            Stock
        End Enum

        ''' <summary>
        ''' Pages of products are ordered by this text, and the id search compares it exactly.
        ''' </summary>
        Public Property IdProducto As String
        Public Property NombreProducto As String
        Public Property IdMarca As Integer
        Public Property NombreMarca As String
        Public Property IdRubro As Integer
        Public Property NombreRubro As String
        Public Property IdSucursal As Integer
        Public Property NombreSucursal As String
        ''' <summary>
        ''' Productos_G copies PrecioVentaConIVA or PrecioVentaSinIVA here, as
        ''' consultarPreciosConIVA chooses.
        ''' </summary>
        Public Property PrecioVenta As Decimal
        ''' <summary>
        ''' One of this pair is the list's stored price and the other is worked out from Alicuota
        ''' and rounded to two decimals; both are 0 when the list has no price for the product.
        ''' </summary>
        Public Property PrecioVentaConIVA As Decimal
        Public Property PrecioVentaSinIVA As Decimal
        ''' <summary>
        ''' The price row's date; the catalogue tests expect it with seconds, in
        ''' ToStringFormatoPropio's layout.
        ''' </summary>
        Public Property FechaActualizacion As String
        Public Property CodigoDeBarras As String
        Public Property IdMoneda As Integer
        Public Property NombreMoneda As String
        ''' <summary>
        ''' A percentage: 21 gives the factor 1 + 21 / 100 = 1.21.
        ''' </summary>
        Public Property Alicuota As Decimal
        ''' <summary>
        ''' The stock of the branch in IdSucursal, not a total over branches.
        ''' </summary>
        Public Property Stock As Decimal

    End Class

End Namespace
