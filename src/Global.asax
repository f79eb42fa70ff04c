<%@ Application Inherits="WebAPI.WebApiApplication" %>
