Imports System.Security.Claims
Imports System.Threading.Tasks
Imports Microsoft.AspNet.Identity

''' <summary>
''' A user of the project's own Usuarios, as ASP.NET Identity sees it: Id and UserName are its
''' IdUsuario.
''' </summary>
Public Class ApplicationUser
    Implements IUser(Of String)

    Public Property Id As String Implements IUser(Of String).Id
    Public Property UserName As String Implements IUser(Of String).UserName
    Friend Property Clave As String

    Public Function GenerateUserIdentityAsync(manager As UserManager(Of ApplicationUser), authenticationType As String) As Task(Of ClaimsIdentity)
        Return manager.CreateIdentityAsync(Me, authenticationType)
    End Function
End Class
