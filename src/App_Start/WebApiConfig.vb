''' <summary>
''' Configures Web API at startup: turns on CORS and routes api/{controller}/{id} requests to
''' controllers, with the id optional.
''' </summary>
Public Module WebApiConfig
    Public Sub Register(ByVal config As HttpConfiguration)
        ' Web API の設定およびサービス
        config.EnableCors()

        ' Web API ルート
        config.Routes.MapHttpRoute(
            name:="DefaultApi",
            routeTemplate:="api/{controller}/{id}",
            defaults:=New With {.id = RouteParameter.Optional}
        )
    End Sub
End Module
