' Stand-in for the maker's library (Brivitia.Ayudantes): holds the server and database that
' DataAccess connects to.
Namespace Global.Brivitia.Ayudantes
    Public NotInheritable Class Conexiones
        Public Shared Property Base As String
        Public Shared Property BaseSegura As String
        Public Shared Property Servidor As String
    End Class
End Namespace
