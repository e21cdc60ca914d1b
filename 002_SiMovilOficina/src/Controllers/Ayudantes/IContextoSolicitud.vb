' Contract for reading request data: headers as text or nullable numbers, the requester, the URI
' and the method.
Imports SiMovil.Oficina.Entidades

Namespace Controllers.Ayudantes
    Public Interface IContextoSolicitud
        Function GetHeaderNumber(header As Headers) As Long?
        Function GetHeader(header As Headers) As String
        Function Solicitante() As String
        Function RequestURI() As String
        Function Metodo() As String
    End Interface
End Namespace
