''' <summary>
''' The module's screens in the running site (site.sh test serves a fresh one), over HTTP. Each test
''' has tabs of its own, the module on a tab having the tab's number as its ModuleId.
''' </summary>
Public Class SiteTests

    ''' <summary>
    ''' Folder of the running site on disk, read from HITCOUNTER_SITE; the tests join it with
    ''' relative paths to check the files that the module writes.
    ''' </summary>
    Private Shared ReadOnly Site As String = Environment.GetEnvironmentVariable("HITCOUNTER_SITE")

    <Fact>
    Public Sub View_BeforeAnySettings_AsksForThemAndCountsNothing()
        Assert.Contains("has no settings yet", New Browser().Open(Browser.View(10)))
        ' The counter file is named by ModuleId, here 10; opening the view alone must not create
        ' it.
        Assert.False(File.Exists(Path.Combine(Site, "App_Data/HitCounter/10.xml")))
    End Sub

    <Fact>
    Public Sub Settings_SavedThenShownInTheView()
        Dim browser As New Browser
        browser.Open(Browser.View(20) & "&ctl=edit")
        ' txtText is the text box inside the template's TextEditor, so it is found by its own id
        ' rather than by txtTemplate.
        Assert.Equal({"6", "[HITCOUNTER] views", "30"}, {browser.Value("txtNumberLength"), browser.Value("txtText"), browser.Value("txtCookiesExpiryDays")})

        ' Initial hits 41 plus the hit of the view that the save returns to gives 42, padded to
        ' length 4 as 0042, one span per digit whose class ends in that digit.
        browser.SaveSettings(20, 0, "4", "41", "<b>[HITCOUNTER]</b> views")
        ' The save redirects to the plain view, so the final URL carries no ctl.
        Assert.Null(HttpUtility.ParseQueryString(browser.Url.Query)("ctl"))
        Assert.Contains("<b><span class=""IxbeDor_Number0"">0</span><span class=""IxbeDor_Number0"">0</span>" &
                        "<span class=""IxbeDor_Number4"">4</span><span class=""IxbeDor_Number2"">2</span></b> views", browser.Page)
        ' A second GET counts again: 43.
        browser.Open(Browser.View(20))
        Assert.Equal("0043", browser.Count())

        browser.Open(Browser.View(20) & "&ctl=edit")
        ' The edit screen offers the current count, 43, as the initial hits.
        Assert.Equal({"4", "<b>[HITCOUNTER]</b> views", "43", "30"},
                     {browser.Value("txtNumberLength"), browser.Value("txtText"), browser.Value("txtInitialHits"), browser.Value("txtCookiesExpiryDays")})
        Assert.Contains("selected=""selected"" value=""0""", browser.Page)

        ' Back drops the typed length 9, and its view counts one more hit, still padded to four
        ' digits: 0044.
        browser.Post("btnBack", "txtNumberLength", "9")
        Assert.Equal("0044", browser.Count())

        ' Tab 21 has a counter of its own; empty initial hits starts it at zero, so its first view
        ' shows 1.
        browser.SaveSettings(21, 0, "1", "")
        Assert.Equal("1", browser.Count())
    End Sub

    <Fact>
    Public Sub HitOption1_DoesNotCountPostbacks()
        Dim browser As New Browser
        browser.SaveSettings(30, 1, "1", "0")
        Assert.Equal("1", browser.Count())
        ' A postback without a button is not counted under option 1, while the GET below is.
        browser.Post("")
        Assert.Equal("1", browser.Count())
        browser.Open(Browser.View(30))
        Assert.Equal("2", browser.Count())
    End Sub

    <Fact>
    Public Sub HitOption2_CountsOncePerSession()
        Dim browser As New Browser
        browser.SaveSettings(31, 2, "1", "0")
        ' The view after saving and this open share one session, so together they add one hit.
        browser.Open(Browser.View(31))
        Assert.Equal("1", browser.Count())
        ' A new session counts again.
        EndSession(browser)
        browser.Open(Browser.View(31))
        Assert.Equal("2", browser.Count())
    End Sub

    <Fact>
    Public Sub HitOption3_CountsOncePerCookie()
        Dim browser As New Browser
        browser.SaveSettings(32, 3, "1", "0")
        ' Ending the session does not count again under option 3, because the browser still holds
        ' its cookie.
        EndSession(browser)
        browser.Open(Browser.View(32))
        Assert.Equal("1", browser.Count())
        ' A browser without that cookie counts as a new visitor: 2.
        Dim stranger As New Browser
        stranger.Open(Browser.View(32))
        Assert.Equal("2", stranger.Count())
    End Sub

    <Fact>
    Public Sub TwoTabs_CountApart_AndLongCountsShowWhole()
        Dim browser As New Browser
        ' A count longer than NumberLength is shown whole: 123 with length 2.
        browser.SaveSettings(40, 0, "2", "122")
        Assert.Equal("123", browser.Count())
        browser.SaveSettings(41, 0, "3", "5")
        Assert.Equal("006", browser.Count())
        browser.Open(Browser.View(40))
        ' Tab 40 went on from 123, unaffected by tab 41.
        Assert.Equal("124", browser.Count())
    End Sub

    <Fact>
    Public Sub View_ActionMenu_LinksToEditAndLicense()
        ' With mid given, the ModuleId is 51, and the action links carry mid=51 with & escaped as
        ' &amp; in the HTML.
        Dim page As String = New Browser().Open("/Default.aspx?tabid=50&mid=51")
        Assert.Contains("<a href=""/Default.aspx?tabid=50&amp;ctl=edit&amp;mid=51"">Edit</a>", page)
        Assert.Contains("<a href=""/Default.aspx?tabid=50&amp;ctl=license&amp;mid=51"">License</a>", page)
    End Sub

    <Fact>
    Public Sub ClearCache_EmptiesTheSiteCache()
        Dim browser As New Browser
        Assert.Equal("full", browser.Open("/CacheProbe.aspx?put=1"))
        ' Clearing the cache also removes the probe's entry, which the module never put there.
        browser.Open("/DesktopModules/HitCounter/UC_ClearCache.aspx")
        Assert.Equal("empty", browser.Open("/CacheProbe.aspx"))
    End Sub

    <Fact>
    Public Sub License_SavedFromTheViewsMenu()
        Dim license As String = Path.Combine(Site, "Portals/0/IxbeDor_License/ixbedor_hitcounter_license.xml")
        Dim browser As New Browser
        browser.Open(Browser.View(60))
        ' The link's href is HTML-escaped, so it is decoded before it is opened.
        browser.Open(WebUtility.HtmlDecode(Regex.Match(browser.Page, "href=""([^""]*)"">License<").Groups(1).Value))
        ' & and < in the name must come back unchanged from the XML file.
        browser.Post("btnUpdate", "txtLicenseTo", "Ann & Co <Ltd>", "txtLicenseKey", "KEY-1")
        Assert.Equal(Browser.View(60), browser.Url.PathAndQuery)
        Assert.Equal({"Module=IxbeDor HitCounter", "LicenseTo=Ann & Co <Ltd>", "Version=1.4.0", "LicenseKey=KEY-1"}, LicenseValues(license))

        browser.Open(Browser.View(60) & "&ctl=license&mid=60")
        ' A second save replaces the earlier values instead of adding to them.
        browser.Post("btnUpdate", "txtLicenseTo", "Bob", "txtLicenseKey", "KEY-2")
        Assert.Equal({"Module=IxbeDor HitCounter", "LicenseTo=Bob", "Version=1.4.0", "LicenseKey=KEY-2"}, LicenseValues(license))

        File.Delete(license)
        browser.Open(Browser.View(60) & "&ctl=license&mid=60")
        ' Back saves nothing, so the deleted file stays gone.
        browser.Post("btnBack", "txtLicenseTo", "Carl", "txtLicenseKey", "KEY-3")
        Assert.Equal(Browser.View(60), browser.Url.PathAndQuery)
        Assert.False(File.Exists(license))
    End Sub

    ''' <summary>
    ''' Gives one name=text string for each child of the IxbeDor root, in file order.
    ''' </summary>
    Private Shared Function LicenseValues(ByVal license As String) As String()
        Dim xmldocread As New Xml.XmlDocument
        xmldocread.Load(license)
        Return xmldocread.SelectNodes("/IxbeDor/*").Cast(Of Xml.XmlNode).Select(Function(node) node.Name & "=" & node.InnerText).ToArray()
    End Function

    Private Shared Sub EndSession(ByVal browser As Browser)
        ' An expired cookie is no longer sent, so the server starts a new session; the browser's
        ' other cookies are kept.
        browser.Cookies.GetCookies(New Uri(Browser.Root))("ASP.NET_SessionId").Expired = True
    End Sub

End Class
