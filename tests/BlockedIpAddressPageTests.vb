''' <summary>
''' Checks the blocked-IP-address page by fetching it over HTTP from the site that the shared
''' fixture serves, and by asserting on the raw HTML that comes back. Each test builds its request
''' through the fixture's client: a plain GET, a GET with an X-Forwarded-For header, a postback of
''' the page's own hidden fields, or a GET with markup in the query. The expected styling text is
''' read from the repository's web.config, so changing those settings does not break the assertions.
''' </summary>
<Collection("Site")>
Public Class BlockedIpAddressPageTests
    Private ReadOnly _site As SiteFixture

    Public Sub New(site As SiteFixture)
        _site = site
    End Sub

    Private Function Body(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' Reloads src/web.config on every call and takes the first add element whose key matches,
    ''' wherever it sits. First throws if no element has that key.
    ''' </summary>
    Private Function Setting(key As String) As String
        Dim config = XDocument.Load(IO.Path.Combine(_site.Root, "src", "web.config"))
        Return config.Descendants("add").First(Function(a) a.@key = key).@value
    End Function

    ''' <summary>Asserts that each part occurs in the page, each after the one before it.</summary>
    Private Sub AssertInOrder(page As String, ParamArray parts As String())
        ' Each search starts where the previous match ended, so parts may not overlap. For
        ' example, in "abb" with parts "ab" then "b", "ab" is found at 0, position becomes 2, and
        ' "b" is found at 2.
        Dim position = 0
        For Each part In parts
            Dim found = page.IndexOf(part, position, StringComparison.Ordinal)
            Assert.True(found >= 0, $"'{part}' is missing or out of order")
            position = found + part.Length
        Next
    End Sub

    <Fact>
    Public Sub PageShowsItsPartsInOrder()
        ' No forwarded header is sent, so the page should show the connection's own loopback
        ' address.
        Dim response = _site.GetPage()
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        AssertInOrder(Body(response),
            "<head id=""Head1"">",
            "images/favicon.ico",
            "App_Themes/stylesheet-8000.css",
            "<title>",
            ".PageBackground { background-color: " & Setting("PageBackgroundColour") & "; }",
            "body { font-family: " & Setting("FontFamily") & "; font-size: " & Setting("FontSize") & "; }",
            "<meta http-equiv=""Content-Type""",
            "</head>",
            "<body class=""PageBackground"">",
            "<form method=""post""",
            "/ScriptResource.axd",
            "_updateControls([], [], [], 3600)",
            "<div class=""ErrorPanel"">",
            "<a href=""/""",
            "<img src=""/images/logos/passwordstate_logo.png"" id=""Img1""",
            "</a>",
            "<div class=""ErrorTitle"">",
            "<img id=""Image1"" src=""../images/black-error-16.png""",
            "&nbsp;Blocked IP Address</div>",
            "<div class=""line""",
            "It appears your IP Address of <strong>'127.0.0.1'</strong> has been blocked",
            "administrators",
            "</form>",
            "</html>")
    End Sub

    <Fact>
    Public Sub EveryLinkedFileIsServed()
        ' Collects every src and href value and decodes entities such as &amp;. It drops the bare
        ' "/" home link, which points to the site root.
        Dim links = Regex.Matches(Body(_site.GetPage()), "(?:src|href)=""([^""]+)""").
            Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).
            Where(Function(link) link <> "/").ToList()
        ' Pins the number of linked files, so adding or removing a link on the page means changing
        ' this count.
        Assert.Equal(7, links.Count)
        For Each link In links
            ' Each link is resolved against the page's address, so "../images/..." resolves to the
            ' images folder at the site root.
            Dim response = _site.Client.GetAsync(New Uri(_site.PageUri, link)).Result
            Assert.True(response.StatusCode = HttpStatusCode.OK, $"{link}: {response.StatusCode}")
        Next
    End Sub

    <Fact>
    Public Sub ForwardedForShowsItsFirstEntryEncoded()
        ' The header has a leading space and a second entry. Split keeps only the first entry,
        ' Trim removes the spaces, and the quote and ampersand must come back HTML-encoded.
        Dim page = Body(_site.GetPage(forwardedFor:=" 203.0.113.7'&x , 127.0.0.1"))
        Assert.Contains("<strong>'203.0.113.7&#39;&amp;x'</strong>", page)
    End Sub

    <Fact>
    Public Sub PostbackKeepsTheStylingThroughEncryptedViewState()
        Dim page = Body(_site.GetPage())
        ' Gathers every hidden input, decoding its value, so that the form can be posted back
        ' unchanged.
        Dim fields = Regex.Matches(page, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]+"" value=""([^""]*)""").
            ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
        ' Latin1 maps each byte to exactly one character. A plain-text search of the decoded view
        ' state therefore cannot miss the class name because of a decoding failure.
        Dim viewState = Text.Encoding.Latin1.GetString(Convert.FromBase64String(fields("__VIEWSTATE")))
        Assert.DoesNotContain("PageBackground", viewState)

        ' Posting the hidden fields back makes a postback, and the styling must be rendered again
        ' in the response.
        Dim response = _site.Client.PostAsync(_site.PageUri, New FormUrlEncodedContent(fields)).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        AssertInOrder(Body(response),
            "App_Themes/stylesheet-8000.css",
            ".PageBackground { background-color: " & Setting("PageBackgroundColour") & "; }",
            "</head>",
            "&nbsp;Blocked IP Address</div>")
    End Sub

    <Fact>
    Public Sub MarkupLikeInputIsRefused()
        ' The query decodes to a script tag. ASP.NET request validation rejects it with a 500
        ' error, before any page content is rendered.
        Dim response = _site.GetPage("?q=%3Cscript%3E")
        Dim page = Body(response)
        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        Assert.Contains("HttpRequestValidationException", page)
        Assert.DoesNotContain("Blocked IP Address", page)
    End Sub
End Class
