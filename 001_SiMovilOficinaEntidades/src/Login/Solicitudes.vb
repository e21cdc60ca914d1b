Namespace Login

    Public Class QRLoginRequest
        Public Property QR As String
    End Class

    Public Class LoginRequest
        Public Property Username As String
        Public Property Password As String
    End Class

    Public Class AuthenticateResponse
        Public Property Token As String
        Public Property Permisos As String()
    End Class

    ''' <summary>
    ''' Token is the company token's text; QR the data of the QR that was accepted.
    ''' </summary>
    Public Class AuthenticateResponseEmpresa
        Public Sub New(token As String, qr As QRRequest)
            Me.Token = token
            Me.QR = qr
        End Sub

        Public Property Token As String
        Public Property QR As QRRequest
    End Class

End Namespace
