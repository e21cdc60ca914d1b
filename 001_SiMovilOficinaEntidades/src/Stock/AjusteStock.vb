Namespace Stock

    ''' <summary>
    ''' AjusteStock_I sends the IdProducto and Cantidad of a page as two arrays and pairs them again
    ''' by position.
    ''' </summary>
    Public Class AjusteStock

        Public Property IdProducto As String
        Public Property Cantidad As Decimal

    End Class

End Namespace
