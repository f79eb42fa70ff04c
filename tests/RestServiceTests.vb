''' <summary>
''' Exercises the RestService endpoint through the Api helpers, posting masters with unique KIHON1
''' values and reading them back by id or by search. POST creates a master with its MEISAI lines,
''' GET by id returns the master with only its own lines, and id 0 yields 404. PUT applies each
''' line's STATUS of ADD, MOD or DEL, while a body without MEISAI leaves the lines intact. DELETE
''' removes the master and its lines, after which modifying a removed line fails. Search returns one
''' row per line, keeps lineless masters with a null MEISAI_SEQ, matches part of KIHON1, and CORS
''' allows any origin with *.
''' </summary>
Public Class RestServiceTests
    <Fact>
    Public Sub PostStoresMasterAndLines()
        Dim kihon1 = Unique()
        Dim kihon = GetJson($"api/RestService/{PostNew(kihon1, "a", "b")}")
        Assert.Equal(kihon1, kihon.GetProperty("KIHON1").GetString())
        Assert.Equal("k2", kihon.GetProperty("KIHON2").GetString())
        Assert.Equal({"a", "b"}, Texts(kihon.GetProperty("MEISAI"), "MEISAI1"))
        ' A body without a MEISAI list stores the master alone.
        Dim bare = Unique()
        Assert.Equal(HttpStatusCode.NoContent, Send("POST", "api/RestService", New With {.KIHON1 = bare}).StatusCode)
        Assert.Equal(0, LinesOf(Search(kihon1:=bare)(0).GetProperty("KIHON_SEQ").GetInt32()).GetArrayLength())
    End Sub

    <Fact>
    Public Sub GetByIdGivesMasterWithOnlyItsLines()
        Dim id = PostNew(Unique(), "a", "b", "c")
        PostNew(Unique(), "other")
        Dim meisai = LinesOf(id)
        Assert.Equal({"a", "b", "c"}, Texts(meisai, "MEISAI1"))
        Assert.All(Texts(meisai, "KIHON_SEQ"), Sub(k) Assert.Equal(id.ToString(), k))
        Assert.Equal(HttpStatusCode.NotFound, Send("GET", "api/RestService/0").StatusCode)
    End Sub

    <Fact>
    Public Sub PutAddsModifiesAndDeletesLinesByStatus()
        Dim id = PostNew(Unique(), "a", "b", "c")
        Dim seqs = Texts(LinesOf(id), "MEISAI_SEQ")
        Dim body = New With {.KIHON_SEQ = id, .KIHON1 = "changed", .MEISAI = New Object() {
            New With {.STATUS = "ADD", .MEISAI1 = "d"},
            New With {.STATUS = "MOD", .KIHON_SEQ = id, .MEISAI_SEQ = CInt(seqs(0)), .MEISAI1 = "a2"},
            New With {.STATUS = "DEL", .KIHON_SEQ = id, .MEISAI_SEQ = CInt(seqs(1))}}}
        Assert.Equal(HttpStatusCode.NoContent, Send("PUT", "api/RestService", body).StatusCode)
        Dim kihon = GetJson($"api/RestService/{id}")
        Assert.Equal("changed", kihon.GetProperty("KIHON1").GetString())
        Assert.Equal({"a2", "c", "d"}, Texts(kihon.GetProperty("MEISAI"), "MEISAI1"))
        ' A body without a MEISAI list changes the master and keeps its lines.
        Assert.Equal(HttpStatusCode.NoContent, Send("PUT", "api/RestService", New With {.KIHON_SEQ = id, .KIHON1 = "again"}).StatusCode)
        kihon = GetJson($"api/RestService/{id}")
        Assert.Equal("again", kihon.GetProperty("KIHON1").GetString())
        Assert.Equal({"a2", "c", "d"}, Texts(kihon.GetProperty("MEISAI"), "MEISAI1"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesMasterAndLines()
        Dim id = PostNew(Unique(), "a")
        Dim seq = CInt(Texts(LinesOf(id), "MEISAI_SEQ")(0))
        Assert.Equal(HttpStatusCode.NoContent, Send("DELETE", $"api/RestService/{id}").StatusCode)
        Assert.Equal(0, Search(id:=id).GetArrayLength())
        ' A line that is gone can't be modified: the PUT fails.
        Dim other = PostNew(Unique())
        Dim body = New With {.KIHON_SEQ = other, .MEISAI = {New With {.STATUS = "MOD", .KIHON_SEQ = id, .MEISAI_SEQ = seq}}}
        Assert.False(Send("PUT", "api/RestService", body).IsSuccessStatusCode)
    End Sub

    <Fact>
    Public Sub SearchGivesOneRowPerLine()
        Dim kihon1 = Unique()
        Dim id = PostNew(kihon1, "a", "b")
        Dim rows = Search(kihon1:=kihon1)
        Assert.Equal({id.ToString(), id.ToString()}, Texts(rows, "KIHON_SEQ"))
        Assert.Equal({kihon1, kihon1}, Texts(rows, "KIHON1"))
        Assert.Equal(Texts(LinesOf(id), "MEISAI_SEQ"), Texts(rows, "MEISAI_SEQ"))
    End Sub

    <Fact>
    Public Sub SearchFiltersByIdAndPartialKihonAndKeepsMastersWithoutLines()
        Dim kihon1 = Unique()
        Dim id = PostNew(kihon1)
        PostNew(Unique(), "other")
        Dim rows = Search(id:=id)
        Assert.Equal(1, rows.GetArrayLength())
        Assert.Equal(id, rows(0).GetProperty("KIHON_SEQ").GetInt32())
        Assert.Equal(JsonValueKind.Null, rows(0).GetProperty("MEISAI_SEQ").ValueKind)
        Assert.Equal({id.ToString()}, Texts(Search(kihon1:=kihon1.Substring(5, 20)), "KIHON_SEQ"))
        Assert.Equal(0, Search(kihon1:=Unique()).GetArrayLength())
    End Sub

    <Fact>
    Public Sub CorsIsOpen()
        Dim req As New HttpRequestMessage(HttpMethod.Get, "api/RestService?id=&kihon1=&kihon2=&kihon3=&kihon4=")
        req.Headers.Add("Origin", "http://client.test")
        Assert.Equal({"*"}, Client.Send(req).Headers.GetValues("Access-Control-Allow-Origin"))
    End Sub
End Class
