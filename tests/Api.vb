''' <summary>
''' Talks HTTP to the running service at BASE_URL (default http://127.0.0.1:8080/).
''' </summary>
Public Module Api
    ''' <summary>
    ''' Every test shares this client, and requests pass relative paths that resolve against this
    ''' base, so the base must end with a slash.
    ''' </summary>
    Public ReadOnly Client As New HttpClient With {.BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("BASE_URL"), "http://127.0.0.1:8080/"))}

    Public Function Send(ByVal method As String, ByVal path As String, Optional ByVal body As Object = Nothing) As HttpResponseMessage
        Dim req As New HttpRequestMessage(New HttpMethod(method), path)
        ' Only a non-null body gets JSON content; without one, the request goes out with no
        ' content.
        If body IsNot Nothing Then req.Content = New StringContent(JsonSerializer.Serialize(body), Text.Encoding.UTF8, "application/json")
        ' Sends synchronously, so the tests need no async code.
        Return Client.Send(req)
    End Function

    Public Function GetJson(ByVal path As String) As JsonElement
        Dim res = Send("GET", path)
        ' Fails the test on any status other than 200 before parsing, so callers only ever get the
        ' body of a successful response.
        Assert.Equal(HttpStatusCode.OK, res.StatusCode)
        Return JsonDocument.Parse(res.Content.ReadAsStringAsync().Result).RootElement
    End Function

    Public Function LinesOf(ByVal id As Integer) As JsonElement
        Return GetJson($"api/RestService/{id}").GetProperty("MEISAI")
    End Function

    Public Function Search(Optional ByVal id As String = "", Optional ByVal kihon1 As String = "") As JsonElement
        ' Every filter is always in the query string; kihon2 through kihon4 are always sent empty.
        Return GetJson($"api/RestService?id={id}&kihon1={kihon1}&kihon2=&kihon3=&kihon4=")
    End Function

    ''' <summary>
    ''' Posts a master with a unique KIHON1 and one line per MEISAI1 given; returns its KIHON_SEQ, found by search.
    ''' </summary>
    Public Function PostNew(ByVal kihon1 As String, ParamArray lines() As String) As Integer
        Dim body = New With {.KIHON1 = kihon1, .KIHON2 = "k2", .MEISAI = lines.Select(Function(l) New With {.MEISAI1 = l})}
        Assert.Equal(HttpStatusCode.NoContent, Send("POST", "api/RestService", body).StatusCode)
        ' Search returns one row per line, and every row carries the same KIHON_SEQ, so the first
        ' row is enough; the unique kihon1 ensures it is this master.
        Return Search(kihon1:=kihon1)(0).GetProperty("KIHON_SEQ").GetInt32()
    End Function

    Public Function Unique() As String
        ' Gives 32 hex digits without hyphens, which keeps KIHON1 values distinct across tests and
        ' runs.
        Return Guid.NewGuid().ToString("N")
    End Function

    Public Function Texts(ByVal rows As JsonElement, ByVal name As String) As String()
        ' ToString turns both numbers and strings into text, so numeric columns compare as
        ' strings.
        Return rows.EnumerateArray().Select(Function(r) r.GetProperty(name).ToString()).ToArray()
    End Function
End Module
