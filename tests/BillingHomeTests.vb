' Starts the site with ./start on a port of its own and stops it when the tests are done.
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Fixed port 8190, the same one passed to ./start below; every request in these tests goes to
    ''' this one page.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:8190/Billing/BillingHome.aspx"
    Public ReadOnly Root As String
    Private ReadOnly server As Process

    Public Sub New()
        Root = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries' folder, one parent at a time, until it finds a folder
        ' holding the start script. TrimEnd drops the trailing slash of BaseDirectory, so
        ' GetDirectoryName returns the parent and not the same folder.
        Do Until File.Exists(Path.Combine(Root, "start"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        Loop
        server = Process.Start(New ProcessStartInfo("bash", "start 8190") With {.WorkingDirectory = Root, .UseShellExecute = False})
        ' Polls every half second for up to three minutes; a refused connection (no response) or a
        ' 502 keeps it waiting.
        Dim deadline As Date = Now.AddMinutes(3)
        Do
            Try
                Fetch(New CookieContainer()).Close()
                Exit Do
            Catch ex As WebException
                ' Any answer but nginx's 502 (Mono not up yet) means the site is there.
                If ex.Response IsNot Nothing AndAlso CType(ex.Response, HttpWebResponse).StatusCode <> HttpStatusCode.BadGateway Then Exit Do
                ' Past the deadline, the server is stopped before the last error is rethrown, so a
                ' failed start leaves no process running.
                If Now > deadline Then Dispose() : Throw
                Threading.Thread.Sleep(500)
            End Try
        Loop
    End Sub

    Public Shared Function Fetch(ByVal cookies As CookieContainer, Optional ByVal form As String = Nothing) As HttpWebResponse
        Dim request As HttpWebRequest = WebRequest.Create(Url)
        ' Redirects are not followed, so tests can read the 302 status and its Location header.
        request.AllowAutoRedirect = False
        request.CookieContainer = cookies
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using body As New StreamWriter(request.GetRequestStream())
                body.Write(form)
            End Using
        End If
        ' A 3xx comes back as a normal response, while error statuses raise WebException, which
        ' the constructor's wait loop relies on.
        Return request.GetResponse()
    End Function

    Public Shared Function Body(ByVal response As HttpWebResponse) As String
        Using reader As New StreamReader(response.GetResponseStream())
            Return reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends TERM to the bash process started in the constructor, waits for kill itself to
        ' finish, then waits for that process to exit.
        Process.Start("kill", "-TERM " & server.Id).WaitForExit()
        server.WaitForExit()
    End Sub

End Class

''' <summary>
''' All tests in this class share one Site through the xUnit class fixture.
''' </summary>
Public Class BillingHomeTests
    Implements IClassFixture(Of Site)

    Private ReadOnly site As Site

    Public Sub New(ByVal site As Site)
        Me.site = site
    End Sub

    Private Shared Function WithStaleSession() As CookieContainer
        Dim cookies As New CookieContainer()
        ' The server has never issued this session id, so the request carries an ASP.NET_SessionId
        ' cookie yet gets a new session, which is the case CheckSession turns into a redirect.
        cookies.Add(New Cookie("ASP.NET_SessionId", "ABCDEFABCDEFABCDEFABCDEF", "/", "127.0.0.1"))
        Return cookies
    End Function

    <Fact>
    Public Sub PageShowsTodaysDatesInsideTheMastersForm()
        Dim response As HttpWebResponse = Site.Fetch(New CookieContainer())
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Dim html As String = Site.Body(response)
        Dim shortDate As String = Date.Today.ToString("dd/MM/yyyy")
        Assert.Contains("$('#lblDate').text('" & Date.Today.ToString("dd MMM yyyy") & "');", html)
        Assert.Contains("$('#txtSelectedDate').val('" & shortDate & "');", html)
        ' The hidden field holding today's date must sit between the opening and closing form
        ' tags; if the field is missing, IndexOf gives -1 and the range check fails.
        Dim field As Integer = html.IndexOf("value=""" & shortDate & """ />")
        Assert.InRange(field, html.IndexOf("<form"), html.IndexOf("</form>"))
    End Sub

    <Fact>
    Public Sub FirstLoadAsksForTheOutletAndAPostbackDoesNot()
        Dim cookies As New CookieContainer()
        Dim html As String = Site.Body(Site.Fetch(cookies))
        Assert.Contains("if(''==''){ changeOutlet();}", html)
        ' Takes the text after the first __VIEWSTATE value attribute, up to the next quote;
        ' posting it back makes the second request a postback.
        Dim viewState As String = html.Split({"id=""__VIEWSTATE"" value="""}, StringSplitOptions.None)(1).Split(""""c)(0)
        Dim postback As HttpWebResponse = Site.Fetch(cookies, "__VIEWSTATE=" & Uri.EscapeDataString(viewState))
        Assert.Equal(HttpStatusCode.OK, postback.StatusCode)
        Dim after As String = Site.Body(postback)
        Assert.Contains("$('#lblDate').text('", after)
        Assert.DoesNotContain("changeOutlet();}", after)
    End Sub

    <Fact>
    Public Sub TimedOutSessionGoesToLoginAndALiveSessionStays()
        Dim response As HttpWebResponse = Site.Fetch(WithStaleSession())
        response.Close()
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/login.aspx", response.Headers("Location"))
        ' A fresh container sends no session cookie at first, so there is no redirect. The second
        ' request carries whatever cookie the first answer set and must get 200.
        Dim cookies As New CookieContainer()
        Site.Fetch(cookies).Close()
        Dim again As HttpWebResponse = Site.Fetch(cookies)
        again.Close()
        Assert.Equal(HttpStatusCode.OK, again.StatusCode)
    End Sub

    <Fact>
    Public Sub RedirectIsLoggedInAppData()
        Dim log As String = Path.Combine(site.Root, "src", "App_Data", "ErrorLog.txt")
        ' Only text appended after this length is checked, so old log entries cannot satisfy the
        ' assertions.
        Dim before As Long = If(File.Exists(log), New FileInfo(log).Length, 0)
        Site.Fetch(WithStaleSession()).Close()
        Dim entry As String = File.ReadAllText(log).Substring(before)
        Assert.Contains("Page_Load", entry)
        Assert.Contains("Exception Path : /Billing/BillingHome.aspx", entry)
    End Sub

End Class
