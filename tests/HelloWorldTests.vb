''' <summary>
''' Checks the HelloWorld endpoint over HTTP: a GET returns the JSON string HelloWorld, and the
''' answer stays JSON even when the Accept header asks only for XML.
''' </summary>
Public Class HelloWorldTests
    <Fact>
    Public Sub GetAnswersHelloWorld()
        Assert.Equal("HelloWorld", GetJson("api/HelloWorld").GetString())
    End Sub

    <Fact>
    Public Sub AskingForXmlStillGetsJson()
        Dim req As New HttpRequestMessage(HttpMethod.Get, "api/HelloWorld")
        req.Headers.Accept.ParseAdd("application/xml")
        Dim res = Client.Send(req)
        Assert.Equal("application/json", res.Content.Headers.ContentType.MediaType)
        Assert.Equal("""HelloWorld""", res.Content.ReadAsStringAsync().Result)
    End Sub
End Class
