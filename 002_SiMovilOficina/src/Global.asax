<%@ Application Inherits="SiMovil.Oficina.WebApiApplication" %>
