''' <summary>
''' Test helper: a browser of the running site (HITCOUNTER_URL) that keeps its cookies, follows
''' redirects and posts the page's form back as a click on one of its buttons.
''' </summary>
Public Class Browser
    Public Shared ReadOnly Root As String = If(Environment.GetEnvironmentVariable("HITCOUNTER_URL"), "http://127.0.0.1:8080")

    Public ReadOnly Cookies As New CookieContainer
    Private ReadOnly _client As New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies})
    Public Page As String
    Public Url As Uri

    Public Shared Function View(ByVal tabId As Integer) As String
        Return "/Default.aspx?tabid=" & tabId
    End Function

    Public Function Open(ByVal pathAndQuery As String) As String
        Return Read(_client.GetAsync(Root & pathAndQuery).Result)
    End Function

    ''' <summary>Posts the form back with its hidden fields, the button (if any) and the inputs, given as id, value pairs.</summary>
    Public Function Post(ByVal button As String, ParamArray inputs() As String) As String
        Dim fields As New List(Of KeyValuePair(Of String, String))
        For Each hidden As Match In Regex.Matches(Page, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            fields.Add(New KeyValuePair(Of String, String)(hidden.Groups(1).Value, WebUtility.HtmlDecode(hidden.Groups(2).Value)))
        Next
        If button <> "" Then fields.Add(New KeyValuePair(Of String, String)(Name(button), "clicked"))
        For i As Integer = 0 To inputs.Length - 1 Step 2
            fields.Add(New KeyValuePair(Of String, String)(Name(inputs(i)), inputs(i + 1)))
        Next
        Return Read(_client.PostAsync(Url, New FormUrlEncodedContent(fields)).Result)
    End Function

    ''' <summary>The value of the page's text box (or text area) with that id.</summary>
    Public Function Value(ByVal id As String) As String
        Dim tag As Match = Regex.Match(Page, "<(input|textarea)[^>]*name=""[^""]*\$" & Regex.Escape(id) & """[^>]*>\r?\n?([^<]*)")
        Return WebUtility.HtmlDecode(If(tag.Groups(1).Value = "input", Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value, tag.Groups(2).Value))
    End Function

    ''' <summary>The count that the view shows, one digit a span.</summary>
    Public Function Count() As String
        Return String.Concat(Regex.Matches(Page, "class=""IxbeDor_Number\d"">(\d)</span>").Cast(Of Match).Select(Function(digit) digit.Groups(1).Value))
    End Function

    ''' <summary>Saves the settings of the module of the tab and returns to its view.</summary>
    Public Function SaveSettings(ByVal tabId As Integer, ByVal hitOption As Integer, ByVal numberLength As String, ByVal initialHits As String,
                                 Optional ByVal template As String = "[HITCOUNTER] views") As String
        Open(View(tabId) & "&ctl=edit")
        Return Post("btnUpdate", "ddHitOption", hitOption.ToString(), "txtNumberLength", numberLength, "txtTemplate$txtText", template,
                    "txtInitialHits", initialHits, "txtCookiesExpiryDays", "")
    End Function

    Private Function Name(ByVal id As String) As String
        Return Regex.Match(Page, "name=""([^""]*\$" & Regex.Escape(id) & ")""").Groups(1).Value
    End Function

    Private Function Read(ByVal response As HttpResponseMessage) As String
        Url = response.RequestMessage.RequestUri
        Page = response.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
        Return Page
    End Function
End Class
