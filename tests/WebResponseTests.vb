''' <summary>
''' Checks the content each TORTERIOWebResponse constructor stores, and that cookies and headers are
''' held by name.
''' </summary>
Public Class WebResponseTests

    <Fact>
    Public Sub Constructors_SetContentStatusAndHeaders()
        ' The MIME type "application/json" alone wraps the text as a JsonString; UTF-8 and OK are
        ' the defaults.
        Dim json As New TORTERIOWebResponse("application/json", "{""a"":1}")
        Assert.IsType(Of WebFunction.JsonString)(json.RawData)
        Assert.Equal("{""a"":1}", json.RawData.ToString())
        Assert.Equal(WebApiConst.UTF8Encoding, json.ContentEncoding)
        Assert.Equal(HttpStatusCode.OK, json.Status)

        ' With a charset suffix, the text stays a plain String and the given status is kept.
        Dim plain As New TORTERIOWebResponse("application/json; charset=utf-8", System.Text.Encoding.ASCII, "x", HttpStatusCode.Accepted)
        Assert.Equal("x", plain.RawData)
        Assert.Equal(HttpStatusCode.Accepted, plain.Status)

        ' False gives an attachment disposition.
        Dim file As New TORTERIOWebResponse("application/pdf", {1, 2}, "a.pdf", False)
        Assert.Equal(New Byte() {1, 2}, file.RawData)
        Assert.Equal("attachment; filename=""a.pdf""", file.ContentHeaders("Content-Disposition"))
        ' A second content with a file name throws, because Content-Disposition is already set.
        Assert.Throws(Of ArgumentException)(Sub() file.SetContentAsBytes({3}, "application/pdf", "b.pdf", True))

        ' Any object is kept as data without a MIME type; a status alone leaves no data.
        Dim data As New TORTERIOWebResponse(42)
        Assert.Equal(42, data.RawData)
        Assert.Null(data.MimeType)
        Assert.Null(New TORTERIOWebResponse(HttpStatusCode.NotFound).RawData)
    End Sub

    <Fact>
    Public Sub AddCookieAndHeader_KeyedByName()
        Dim response As New TORTERIOWebResponse(HttpStatusCode.NoContent)
        ' No expiry is passed, so Expires stays Nothing.
        response.AddCookie(WebApiConst.CookieSession, "abc", "example.org")
        response.AddHeader("X-Test", "1")
        ' True gives an inline disposition.
        response.AddContentDisposition("b.txt", True)

        Dim cookie = response.Cookies(WebApiConst.CookieSession)
        Assert.Equal("abc", cookie.GetValue())
        Assert.Equal("example.org", cookie.Domain)
        Assert.Null(cookie.Expires)
        Assert.Equal("1", response.Headers("X-Test"))
        Assert.Equal("inline; filename=""b.txt""", response.ContentHeaders("Content-Disposition"))
        ' A name already used, whether for a cookie or a header, throws ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() response.AddCookie(WebApiConst.CookieSession, "def", "example.org"))
        Assert.Throws(Of ArgumentException)(Sub() response.AddHeader("X-Test", "2"))
    End Sub

End Class
