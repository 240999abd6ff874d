' Shared helpers for a module running inside ASP.NET requests: cache cleanup and insertion on
' HttpContext.Current.Cache, cookie read and write with a default fallback, fetching a URL as
' text, and loose parsing of booleans and integers. The cache and cookie helpers read
' HttpContext.Current, so they must run during a request. GetCookie falls back to SetCookie, so a
' missing cookie is created with its default for later requests.
#Region "References"
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Caching
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports DotNetNuke.Common.Utilities
Imports System.Web.HttpServerUtility
#End Region

Public Module Utils

    Public Sub ClearCaches()
        Dim cacheEnumerator As IDictionaryEnumerator = HttpContext.Current.Cache.GetEnumerator()

        While (cacheEnumerator.MoveNext())
            RemoveCache(cacheEnumerator.Key.ToString())
        End While
    End Sub
    ''' <summary>
    ''' Matching is by substring, not prefix, and is case-sensitive: "Hit" removes both
    ''' "HitCounter_5" and "MyHits". An empty or blank cacheName matches every key.
    ''' </summary>
    Public Sub ClearCaches(ByVal cacheName As String)
        Dim cacheEnumerator As IDictionaryEnumerator = HttpContext.Current.Cache.GetEnumerator()

        While (cacheEnumerator.MoveNext())
            If cacheEnumerator.Key.ToString().IndexOf(cacheName.Trim()) >= 0 Then
                RemoveCache(cacheEnumerator.Key.ToString())
            End If
        End While
    End Sub

    Public Sub RemoveCache(ByVal key As String)
        System.Web.HttpContext.Current.Cache.Remove(key)
    End Sub
    ''' <summary>
    ''' Nothing is skipped because Cache.Insert rejects null values. An existing key is overwritten.
    ''' The entry expires one day after insertion, and TimeSpan.Zero turns off sliding expiration.
    ''' </summary>
    Public Sub AddNewCache(ByVal key As String, ByVal value As Object)
        If value Is Nothing Then
            Return
        End If
        System.Web.HttpContext.Current.Cache.Insert(key, value, Nothing, DateTime.Now.AddDays(1), TimeSpan.Zero, System.Web.Caching.CacheItemPriority.Normal, Nothing)
    End Sub

    ''' <summary>
    ''' Any failure, including an error status thrown by GetResponse, returns "" rather than raising
    ''' an exception.
    ''' </summary>
    Public Function GetWebHtmlSourceCode(ByVal url As String) As String
        Dim responseData As String = ""
        Try


            Dim wreq As WebRequest = WebRequest.Create(url)

            ' Get the response instance.
            Using wresp As WebResponse = wreq.GetResponse()

                ' Get the response stream.
                Using reader As New StreamReader(wresp.GetResponseStream())

                    ' Read the response stream (html source).
                    responseData = reader.ReadToEnd()


                End Using
            End Using
        Catch ex As Exception
            Return responseData
        End Try
        Return responseData
    End Function

    Public Function ModuleVersion() As String
        Return "1.4.0"
    End Function

    Public Function GetIxbeDorFreeLink(ByVal portalID As Integer) As String
        Dim mystringbuilder As New StringBuilder
        Dim _domainName As String = GetDomainName().ToLower().Trim()

        mystringbuilder.Append("<!-- '''''''''''''''''''''''''''''''''''''''''''' --> " & Environment.NewLine)
        mystringbuilder.Append("<!-- IxbeDor HitCounter v1.4.0 (ENTERPRISE)       -->" & Environment.NewLine)
        mystringbuilder.Append("<!-- Visit our site at http://www.ixbedor.com     -->" & Environment.NewLine)
        mystringbuilder.Append("<!-- '''''''''''''''''''''''''''''''''''''''''''' -->" & Environment.NewLine)

        Return mystringbuilder.ToString()
    End Function

    Public Sub SetCookie(ByVal cookieName As String, ByVal value As String, ByVal expireDays As Integer)
        Dim cookieObj As New HttpCookie(cookieName)
        ' The value is stored as a subkey named like the cookie itself, which is why GetCookie
        ' reads Item(cookieName) and not Value.
        cookieObj.Item(cookieName) = value
        cookieObj.Expires = Date.Now.AddDays(expireDays)
        HttpContext.Current.Response.Cookies.Add(cookieObj)
    End Sub
    Public Function GenerateRandomNumber(ByVal min As Integer, ByVal max As Integer) As Integer
        ' Seeded from a new Guid, not the clock, so calls within one clock tick don't repeat.
        Dim generator As New Random(Guid.NewGuid().GetHashCode())
        ' The upper bound is exclusive: (1, 10) yields 1 to 9. If min equals max, the result is
        ' min.
        Return generator.Next(min, max)
    End Function

    Public Function GetCookie(ByVal cookieName As String, ByVal defaultValue As String, ByVal expireDays As Integer) As String
        Dim cookieObj As HttpCookie
        Dim rValue As String = ""

        cookieObj = HttpContext.Current.Request.Cookies(cookieName)

        If Not (cookieObj Is Nothing) Then
            ' A cookie that exists but lacks the subkey yields "", not defaultValue.
            rValue = If(cookieObj.Item(cookieName), "")
        Else
            ' A missing cookie is written to the response with the default value, and that value
            ' is returned for the current request.
            Utils.SetCookie(cookieName, defaultValue, expireDays)
            rValue = defaultValue
        End If

        Return rValue
    End Function

    Public Function ReturnBool(ByVal str As String) As Boolean
        ' After trimming, only "true" in any case or "1" count as True, so "yes" or "2" give
        ' False. Nothing throws.
        If (str.Trim().ToLower() = "true") Or (str.Trim() = "1") Then Return True
        Return False
    End Function

    Public Function GetDomainName() As String
        Dim uri As Uri = HttpContext.Current.Request.Url
        Dim strDomain As String = uri.Host
        ' Only the host is passed on, so the port, path and query are dropped.
        Return IxbeDor.Modules.HitCounter.DomainController.GetDomainFromUrl(strDomain)
    End Function
    Public Function CInteger(ByVal obj As Object) As Integer
        ' Val parses only the leading numeric part, so "42abc" gives 42 and "abc" gives 0. CInt
        ' rounds halves to even, so "2.5" gives 2 and "3.5" gives 4.
        Return CInt(Val(obj))
    End Function

End Module
