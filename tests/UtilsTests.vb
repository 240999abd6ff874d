Public Class UtilsTests

    ''' <summary>
    ''' Subdomains are dropped, so shop.example.jp gives example.jp, while co.jp and co.uk keep
    ''' three labels and shop.example.uk stays whole.
    ''' </summary>
    <Theory>
    <InlineData("example.com", "example.com")>
    <InlineData("www.example.com", "example.com")>
    <InlineData("example.co.jp", "example.co.jp")>
    <InlineData("shop.example.jp", "example.jp")>
    <InlineData("shop.example.uk", "shop.example.uk")>
    <InlineData("blog.example.com", "example.com")>
    <InlineData("a.b.mysite.com", "mysite.com")>
    <InlineData("shop.example.co.uk", "example.co.uk")>
    <InlineData("", "")>
    Public Sub GetDomainFromUrl_GroupsHostNames(hostName As String, expected As String)
        Assert.Equal(expected, DomainController.GetDomainFromUrl(hostName))
    End Sub

    <Fact>
    Public Sub ValueHelpers_ReadLooseInput()
        ' Case and surrounding spaces are ignored, and "1" also counts as true.
        Assert.True(Utils.ReturnBool(" TRUE "))
        Assert.True(Utils.ReturnBool("1"))
        Assert.False(Utils.ReturnBool("yes"))
        ' Examples: "12px" gives 12, "2.5" gives 2, and text with no digits gives 0.
        Assert.Equal(12, Utils.CInteger("12px"))
        Assert.Equal(0, Utils.CInteger("abc"))
        Assert.Equal(2, Utils.CInteger("2.5"))
        ' The upper bound is excluded, so (1, 3) gives 1 or 2, and a minimum above the maximum
        ' throws.
        Assert.InRange(Utils.GenerateRandomNumber(1, 3), 1, 2)
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() Utils.GenerateRandomNumber(5, 1))
    End Sub

    <Fact>
    Public Sub GetWebHtmlSourceCode_ReadsPageOrGivesEmpty()
        Dim page As String = Path.GetTempFileName()
        File.WriteAllText(page, "<p>hello</p>")
        ' A file URI is read like a page; once the file is gone the result is "" rather than an
        ' error.
        Assert.Equal("<p>hello</p>", Utils.GetWebHtmlSourceCode(New Uri(page).AbsoluteUri))
        File.Delete(page)
        Assert.Equal("", Utils.GetWebHtmlSourceCode(New Uri(page).AbsoluteUri))
    End Sub

End Class

Public Class UtilsOnRequestTests

    Private ReadOnly _cache As Caching.Cache

    Public Sub New()
        ' HttpContext reads these app-domain values for its application path, virtual root and id
        ' when no site hosts it.
        AppDomain.CurrentDomain.SetData(".appPath", Path.GetTempPath())
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appId", "HitCounterTests")
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://www.shop.example.co.uk/", ""), New HttpResponse(New StringWriter()))
        _cache = HttpContext.Current.Cache
        Utils.ClearCaches()
    End Sub

    <Fact>
    Public Sub Cookies_MissingGivesDefaultAndSendsIt()
        ' A missing cookie gives the default and is also written to the response, with that
        ' default stored under its own name.
        Assert.Equal("none", Utils.GetCookie("visit", "none", 1))
        Assert.Equal("none", HttpContext.Current.Response.Cookies("visit")("visit"))

        Dim present As New HttpCookie("seen")
        present("seen") = "1"
        HttpContext.Current.Request.Cookies.Add(present)
        Assert.Equal("1", Utils.GetCookie("seen", "none", 1))
    End Sub

    <Fact>
    Public Sub Caches_AddKeepAndClear()
        Utils.AddNewCache("xa", "1")
        ' Adding Nothing under an existing key keeps the earlier value, "1".
        Utils.AddNewCache("xa", Nothing)
        Utils.AddNewCache("bx", "2")
        Utils.AddNewCache("other", "3")
        Assert.Equal("1", _cache("xa"))

        ' Every key containing "x" goes, so "xa" and "bx" are removed and "other" stays.
        Utils.ClearCaches("x")
        Assert.Null(_cache("xa"))
        Assert.Null(_cache("bx"))
        Assert.Equal("3", _cache("other"))

        Utils.RemoveCache("other")
        Assert.Null(_cache("other"))
        Utils.AddNewCache("other", "3")
        ' Without an argument every entry is cleared.
        Utils.ClearCaches()
        Assert.Equal(0, _cache.Count)
    End Sub

    <Fact>
    Public Sub DomainName_OfTheRequestHost()
        ' The request host keeps the same three labels that GetDomainFromUrl keeps for co.uk.
        Assert.Equal("example.co.uk", Utils.GetDomainName())
        Assert.Contains("IxbeDor HitCounter v1.4.0", Utils.GetIxbeDorFreeLink(0))
    End Sub

End Class
