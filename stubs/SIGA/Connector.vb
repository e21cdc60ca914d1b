' Stand-in for the ERP (SIGA), which cannot be had here: the connection to it, opened for the
' user token on whose behalf the ERP works.
Imports SiMovil.Oficina.Entidades.Login

Namespace Global.SiMovil.Oficina.Externals
    Public Class Connector
        Public ReadOnly Property Token As Token

        Private Sub New(token As Token)
            Me.Token = token
        End Sub

        Public Shared Function SIGA(token As Token) As Connector
            Return New Connector(token)
        End Function
    End Class
End Namespace
