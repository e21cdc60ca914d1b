Imports System.Threading.Tasks
Imports Microsoft.AspNet.Identity
Imports Microsoft.AspNet.Identity.Owin
Imports Microsoft.Owin
Imports SiMovil.Oficina.Reglas

''' <summary>
''' Finds the users in the project's own Usuarios and accepts the password that
''' LoginRegla.Authenticate accepts.
''' </summary>
Public Class ApplicationUserManager
    Inherits UserManager(Of ApplicationUser)

    Public Sub New(store As IUserStore(Of ApplicationUser))
        MyBase.New(store)
    End Sub

    ''' <summary>
    ''' Startup registers this with CreatePerOwinContext, so each request gets its own manager and
    ''' store; CommonApiController.CargaConexiones runs before every one is built.
    ''' </summary>
    Public Shared Function Create(options As IdentityFactoryOptions(Of ApplicationUserManager), context As IOwinContext) As ApplicationUserManager
        Controllers.Ayudantes.CommonApiController.CargaConexiones()
        Return New ApplicationUserManager(New UsuariosStore)
    End Function

    ''' <summary>
    ''' The stored Clave is read as a PasswordHasher hash, and a null password is checked as empty
    ''' text. Only Failed rejects, so SuccessRehashNeeded also signs in.
    ''' </summary>
    Public Overrides Function CheckPasswordAsync(user As ApplicationUser, password As String) As Task(Of Boolean)
        Return Task.FromResult(PasswordHasher.VerifyHashedPassword(user.Clave, If(password, "")) <> PasswordVerificationResult.Failed)
    End Function

    ''' <summary>
    ''' Reads Usuarios by IdUsuario; users are not written through Identity.
    ''' </summary>
    Private Class UsuariosStore
        Implements IUserStore(Of ApplicationUser)

        ''' <summary>
        ''' GetUno with Nulo gives Nothing for an unknown id, and the Task then carries Nothing,
        ''' which Identity takes as no such user. Id and UserName both get IdUsuario.
        ''' </summary>
        Public Function FindByIdAsync(userId As String) As Task(Of ApplicationUser) Implements IUserStore(Of ApplicationUser, String).FindByIdAsync
            Dim usuario = New Seguridad.Usuarios().GetUno(userId, Base.AccionesSiNoExisteRegistro.Nulo)
            If usuario Is Nothing Then Return Task.FromResult(Of ApplicationUser)(Nothing)
            Return Task.FromResult(New ApplicationUser With {.Id = usuario.IdUsuario, .UserName = usuario.IdUsuario, .Clave = usuario.Clave})
        End Function

        ''' <summary>
        ''' Names and ids are the same value here, so a lookup by name is a lookup by IdUsuario.
        ''' </summary>
        Public Function FindByNameAsync(userName As String) As Task(Of ApplicationUser) Implements IUserStore(Of ApplicationUser, String).FindByNameAsync
            Return FindByIdAsync(userName)
        End Function

        ''' <summary>
        ''' Any UserManager operation that writes a user through the store fails with this.
        ''' </summary>
        Public Function CreateAsync(user As ApplicationUser) As Task Implements IUserStore(Of ApplicationUser, String).CreateAsync
            Throw New NotSupportedException()
        End Function

        Public Function UpdateAsync(user As ApplicationUser) As Task Implements IUserStore(Of ApplicationUser, String).UpdateAsync
            Throw New NotSupportedException()
        End Function

        Public Function DeleteAsync(user As ApplicationUser) As Task Implements IUserStore(Of ApplicationUser, String).DeleteAsync
            Throw New NotSupportedException()
        End Function

        ''' <summary>
        ''' Empty because the store holds nothing to release; each lookup makes its own Usuarios
        ''' rule.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Class
