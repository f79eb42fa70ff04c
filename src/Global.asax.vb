' At application start, runs WebApiConfig.Register, then clears the XML formatter's media types so
' content negotiation won't choose XML.
Imports System.Web.Http
Imports System.Web.Http.Cors

Public Class WebApiApplication
    Inherits System.Web.HttpApplication

    Protected Sub Application_Start()
        GlobalConfiguration.Configure(AddressOf WebApiConfig.Register)

        'XML フォーマットを削除
        GlobalConfiguration.Configuration.Formatters.XmlFormatter.SupportedMediaTypes.Clear()
    End Sub
End Class
