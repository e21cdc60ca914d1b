Imports SiMovil.Oficina.Controllers.Ayudantes

Namespace Entidades
    ''' <summary>
    ''' The headers that the login rules read, taken from the request when it is built.
    ''' </summary>
    Public Class ReceivedHeaders
        Public Sub New(ctx As IContextoSolicitud)
            TokenAsString = ctx.GetHeader(Headers.Token)
            DeviceId = ctx.GetHeader(Headers.DeviceId)
        End Sub

        Public ReadOnly Property TokenAsString As String
        Public ReadOnly Property DeviceId As String
    End Class
End Namespace
