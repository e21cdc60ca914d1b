Namespace Login

    ''' <summary>
    ''' The user token: issued by LoginRegla.Authenticate and checked by LoginRegla.ValidaToken.
    ''' </summary>
    Public Class Token
        Public Property IdToken As String
        Public Property CodigoEmpresa As Long
        Public Property IdSucursal As Nullable(Of Integer)
        Public Property Username As String
        Public Property FechaToken As Date
        Public Property DeviceId As String

        ''' <summary>
        ''' Each call draws a fresh IV, so the same token gives different text on every call.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return EncryptionHelper.ToString(Of Token)(Me)
        End Function

        ''' <summary>
        ''' Convert.FromBase64String throws FormatException on text that is not Base64; text that is
        ''' too short or wrongly signed throws CryptographicException.
        ''' </summary>
        Public Shared Function Parse(valor As String) As Token
            Return EncryptionHelper.Parse(Of Token)(valor)
        End Function

    End Class

End Namespace
