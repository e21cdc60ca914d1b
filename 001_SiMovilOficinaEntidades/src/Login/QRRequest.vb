Namespace Login

    ''' <summary>
    ''' The data that a company's QR carries; the QR text is ToString.
    ''' </summary>
    Public Class QRRequest
        Public Property URLProduccion As String
        Public Property URLTesting As String
        Public Property IdSucursal As Nullable(Of Integer)
        Public Property CodigoEmpresa As Nullable(Of Long)

        Public Overrides Function ToString() As String
            Return EncryptionHelper.ToString(Of QRRequest)(Me)
        End Function

        Public Shared Function Parse(valor As String) As QRRequest
            Return EncryptionHelper.Parse(Of QRRequest)(valor)
        End Function

    End Class

End Namespace
