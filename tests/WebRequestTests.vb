''' <summary>
''' Checks the three ways a TORTERIOWebRequest is built: from System.Web's HttpRequest, from an
''' HttpRequestMessage, and from a Uri with headers. It also checks what each reads back: the verb,
''' host, headers, query, cookies and the looked-up ApiMethod.
''' </summary>
Public Class WebRequestTests
    Inherits RegisteredShopTests

    <Fact>
    Public Sub HttpRequest_ReadsUrlQueryAndCookies()
        ' The third argument is the query text, in which group appears twice.
        Dim request As New Web.HttpRequest("", "http://example.org/shop/total?group=3&factor=2&group=4", "group=3&factor=2&group=4")
        request.Cookies.Add(New Web.HttpCookie(WebApiConst.CookieSession, "abc"))

        Dim webRequest As New TORTERIOWebRequest(request)
        ' Built this way, the request counts as a GET.
        Assert.Equal(WebFunction.RequestTypes.GET, webRequest.RequestType)
        Assert.Equal("example.org", webRequest.GetHost())
        ' Both group values come back joined with a comma, as a NameValueCollection gives them.
        Assert.Equal("3,4", webRequest.GetQueryValue("group"))
        Assert.Equal("abc", webRequest.GetCookie(WebApiConst.CookieSession))
        ' A missing cookie gives Nothing rather than throwing.
        Assert.Null(webRequest.GetCookie("other"))
        ' CType picks the HttpRequest overload for the Nothing argument.
        Assert.Throws(Of ArgumentNullException)(Function() New TORTERIOWebRequest(CType(Nothing, Web.HttpRequest)))
    End Sub

    <Fact>
    Public Sub HttpRequestMessage_ReadsHeadersCookiesAndQuery()
        ' A PUT is read as a POST request type; the query value is URL-encoded.
        Dim message As New HttpRequestMessage(HttpMethod.Put, "http://example.org/shop/save?name=a%20b")
        ' The Cookie header is split into name=value pairs, and GetCookie then finds the second
        ' one.
        message.Headers.Add("Cookie", "session-token=abc; globalUserKey=k1")
        message.Headers.Add("X-Tag", {"one", "two"})
        message.Headers.UserAgent.ParseAdd("test/1.0")

        Dim webRequest As New TORTERIOWebRequest(message)
        Assert.Equal(WebFunction.RequestTypes.POST, webRequest.RequestType)
        Assert.Equal("test/1.0", webRequest.GetUserAgent())
        ' GetHeaderValues gives every value and GetHeaderValue gives the first. The lookup of
        ' "x-tag" finds nothing, so header names are matched with their case.
        Assert.Equal({"one", "two"}, webRequest.GetHeaderValues("X-Tag"))
        Assert.Equal("one", webRequest.GetHeaderValue("X-Tag"))
        Assert.Null(webRequest.GetHeaderValue("x-tag"))
        Assert.Equal("k1", webRequest.GetCookie(WebApiConst.CookieGlobalUserKey))
        Assert.Equal("a b", webRequest.GetQueryValue("name"))
        Dim plain As New TORTERIOWebRequest(New HttpRequestMessage(HttpMethod.Get, "http://example.org/"))
        Assert.Equal(WebFunction.RequestTypes.GET, plain.RequestType)
        ' Without a User-Agent header, the agent is an empty string.
        Assert.Equal("", plain.GetUserAgent())
    End Sub

    <Fact>
    Public Sub UriAndHeaders_LoadsApiMethodAndAddsQueryParams()
        Dim uri As New Uri("http://example.org/shop/total?group=3&factor=2")
        ' The headers come from the collection; with no Cookie header there are no cookies.
        Dim webRequest As New TORTERIOWebRequest(uri, New Specialized.NameValueCollection From {{"User-Agent", "ua"}}, WebFunction.RequestTypes.GET)
        Assert.Equal(uri, webRequest.GetURL())
        Assert.Equal("ua", webRequest.GetUserAgent())
        Assert.Null(webRequest.GetCookie(WebApiConst.CookieSession))

        ' Area and name match regardless of case.
        webRequest.LoadApiMethod("Shop", "Total")
        Assert.Equal("GroupTotal", webRequest.ApiMethod.Method.Name)
        Dim parameters As New Dictionary(Of String, Object) From {{"group", 5}}
        ' The existing group 5 is kept as an Integer, and factor is added as its query text "2".
        webRequest.AddQueryParamsToDict(parameters)
        Assert.Equal(5, parameters("group"))
        Assert.Equal("2", parameters("factor"))

        ' Save is POST only and this request is a GET, so the method loaded before is replaced by
        ' Nothing.
        webRequest.LoadApiMethod("shop", "save")
        Assert.Null(webRequest.ApiMethod)
    End Sub

End Class
