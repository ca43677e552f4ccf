' Drives the page that "./run test" starts, over HTTP, posting back as a browser does.
Public Class PageTests
    Private Const Url = "http://127.0.0.1:8080/recordedsessions.aspx"
    ''' <summary>
    ''' Redirects are not followed, so the Return test can read the 302 and its Location header.
    ''' Cookies are not kept, so a visit carries a cookie only when one is passed as a header, and a
    ''' saved page size cannot leak into other tests.
    ''' </summary>
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .UseCookies = False})

    ''' <summary>
    ''' By default the page is opened with itself as Referer. Passing another header, such as
    ''' Cookie, replaces the Referer rather than adding to it.
    ''' </summary>
    Private Function Open(Optional header As String = "Referer", Optional value As String = Url) As String
        Dim request As New HttpRequestMessage(HttpMethod.Get, Url)
        request.Headers.Add(header, value)
        Return Text(client.Send(request))
    End Function

    Private Function Text(response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ' Posts the page's hidden fields back with the event's target and argument and these other fields.
    Private Function PostBack(html As String, target As String, argument As String, ParamArray fields As String()) As HttpResponseMessage
        ' Collects the double-underscore hidden fields, which match only when name, id and value
        ' come in that order. Their values are HTML-decoded because they appear encoded in the
        ' markup.
        Dim form = Regex.Matches(html, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""").ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
        ' A browser always posts the select element, so its field is sent with an empty value
        ' unless the extra fields set it, as LayoutAction does.
        form(Regex.Match(html, "<select name=""([^""]+)""").Groups(1).Value) = ""
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = argument
        ' The extra fields alternate name and value, so an odd count would index past the end of
        ' the array.
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return client.PostAsync(Url, New FormUrlEncodedContent(form)).Result
    End Function

    Private Function Row(html As String, hostName As String) As String
        ' The lookahead stops the match from crossing a closing </tr>, so it starts in the same
        ' row as the host name. The result is an empty string when no row has that host.
        Return Regex.Match(html, "<tr id=((?!</tr>).)*" & hostName & ".*?</tr>", RegexOptions.Singleline).Value
    End Function

    Private Function RowCount(html As String) As Integer
        ' Counts rows by the name of each row's play image button, which ends in "$PlayImage".
        Return Regex.Matches(html, "\$PlayImage""").Count
    End Function

    Private Function MenuClick(hostName As String, item As String) As String
        Dim html = Open()
        ' Finds, in that host's row, the __doPostBack call whose argument starts with the given
        ' menu path (for example "0:1" is the first menu's second item) and posts back to its
        ' target.
        Return Text(PostBack(html, Regex.Match(Row(html, hostName), "__doPostBack\('([^']+)','" & item).Groups(1).Value, item))
    End Function

    Private Function LayoutAction(html As String, value As String) As HttpResponseMessage
        ' The combo box posts its choice under its own name plus "$Input", and RaisePostBackEvent
        ' reads that field back from the form.
        Return PostBack(html, "GridActionsComboBox", "", "GridActionsComboBox$Input", value)
    End Function

    <Fact>
    Public Sub ListsTheRecordingsNewestFirstTenAPageWithAPager()
        Dim html = Open()
        Assert.Equal(10, RowCount(html))
        ' Whitespace is collapsed because "." does not match line breaks, and the check spans
        ' several rows.
        Assert.Matches("HOST-125.*HOST-122.*HOST-121", Regex.Replace(html, "\s+", " "))
        Assert.Contains("<td>CORP\admin1</td><td>rec125.rsr</td><td><img", html)
        Assert.Contains("<td>Site 0</td><td>10.1.0.25</td><td>00:35:05</td>", html)
        Assert.Contains("progress.gif", Row(html, "HOST-118"))
        Assert.DoesNotContain("black-play-16.png", Row(html, "HOST-118"))
        Assert.DoesNotContain("progress.gif", Row(html, "HOST-125"))
        html = Text(PostBack(html, "RadGrid1", "1"))
        Assert.Contains("HOST-110", html)
        Assert.DoesNotContain("HOST-125", html)
    End Sub

    <Fact>
    Public Sub PlaySendsTheScriptThatPlaysThatRecording()
        ' An image button is posted as a browser does, with no event target and only its click
        ' coordinates under the .x and .y names. Row r0 is the newest recording.
        Dim html = Text(PostBack(Open(), "", "", "RadGrid1$r0$PlayImage.x", "3", "RadGrid1$r0$PlayImage.y", "4"))
        Assert.Contains(">PlaySessionRecording(25);</script>", html)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRowAndItsRecordingFile()
        ' Climbs from the test output folder to the site's recordings folder and creates the file,
        ' so that its deletion can be observed.
        Dim file = IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/App_Data/Recordings/rec123.rsr")
        IO.File.WriteAllText(file, "recording")
        Dim html = MenuClick("HOST-123", "0:0")
        Assert.DoesNotContain("HOST-123", html)
        Assert.Contains("HOST-122", html)
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub MarkCompleteEndsTheRowsProgress()
        Dim html = MenuClick("HOST-124", "0:1")
        Assert.DoesNotContain("progress.gif", Row(html, "HOST-124"))
        Assert.Contains("black-play-16.png", Row(html, "HOST-124"))
    End Sub

    <Fact>
    Public Sub PageSizeShowsThatManyRowsOrAllOnOnePage()
        Dim html = Text(LayoutAction(Open(), "20"))
        Assert.Equal(20, RowCount(html))
        ' After the action runs, the combo box comes back with its empty-valued item selected
        ' rather than "20".
        Assert.Contains("<option value="""" selected>", html)
        html = Text(LayoutAction(html, "0"))
        Assert.True(RowCount(html) > 20)
        ' With every row on one page there is no pager, so no postback to RadGrid1 appears.
        Assert.DoesNotContain("__doPostBack('RadGrid1'", html)
    End Sub

    <Fact>
    Public Sub SavedLayoutKeepsThePageSizeOnTheNextVisit()
        ' The Save action posts from the page already set to 20 rows, so that size is what gets
        ' saved.
        Dim saved = LayoutAction(Text(LayoutAction(Open(), "20")), "Save")
        ' Only the name=value part of the cookie is kept, because it is sent back by hand as a
        ' Cookie header.
        Dim cookie = saved.Headers.GetValues("Set-Cookie").Single(Function(c) c.StartsWith("RecordedSessionsPageSize=")).Split(";"c)(0)
        Assert.Equal(20, RowCount(Open("Cookie", cookie)))
        Assert.Equal(10, RowCount(Open()))
    End Sub

    <Fact>
    Public Sub ReturnGoesBackToTheScreenThePageWasOpenedFrom()
        ' Moves to page 2 first, so Return must use the Referer from the first visit instead of
        ' the page's own postback URL.
        Dim html = Text(PostBack(Open("Referer", "http://127.0.0.1:8080/admin/home.aspx"), "RadGrid1", "1"))
        Dim response = PostBack(html, "ReturnButton", "")
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("http://127.0.0.1:8080/admin/home.aspx", response.Headers.Location.ToString())
    End Sub
End Class
