Imports System.Web.Http

''' <summary>
''' Registers Web API at the start: the attribute routes and the default api/{controller}/{id}.
''' </summary>
Public Class WebApiApplication
    Inherits System.Web.HttpApplication

    Protected Sub Application_Start()
        GlobalConfiguration.Configure(Sub(config)
                                          config.MapHttpAttributeRoutes()
                                          config.Routes.MapHttpRoute("DefaultApi", "api/{controller}/{id}", New With {.id = RouteParameter.Optional})
                                      End Sub)
    End Sub
End Class
