Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports Xunit

' Starts the site with start.sh on a spare port, and stops its whole process tree after the tests.
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' The free port chosen below, used both to start the site and as the base address of every
    ''' client.
    ''' </summary>
    Private ReadOnly port As Integer
    Private ReadOnly server As Process

    Public Sub New()
        ' Binding to port 0 makes the system choose a free port; stopping the listener releases it
        ' so the site can take it.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' The script path climbs four folders up from the test output folder, and the port is its
        ' only argument.
        server = Process.Start("bash", $"{AppContext.BaseDirectory}/../../../../start.sh {port}")
        ' Polls the sign-in page once a second, up to 300 times (about five minutes), before
        ' giving up.
        For attempt = 1 To 300
            Try
                ' A refused connection shows up as an AggregateException from Result, which is
                ' swallowed so the loop waits and retries.
                If NewClient().GetAsync("/Login.aspx").Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(1000)
        Next
        Throw New TimeoutException("the site did not start")
    End Sub

    ' A browser of its own: it keeps its session cookie and does not follow redirects.
    Public Function NewClient() As HttpClient
        ' Each call returns a new client, so each one starts without the session cookie of any
        ' other test.
        Return New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri($"http://127.0.0.1:{port}")}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kill(True) also stops processes that start.sh launched.
        server.Kill(True)
    End Sub
End Class

''' <summary>
''' xUnit builds one Site for all tests in this class and disposes it after the last one.
''' </summary>
Public Class SiteTests
    Implements IClassFixture(Of Site)

    Private Const Home = "/CareDesk/CareDeskHome.aspx"
    Private ReadOnly site As Site

    Public Sub New(site As Site)
        Me.site = site
    End Sub

    Private Function Post(client As HttpClient, path As String, name As String, value As String) As HttpResponseMessage
        Return client.PostAsync(path, New FormUrlEncodedContent({New KeyValuePair(Of String, String)(name, value)})).Result
    End Function

    Private Function SignedIn() As HttpClient
        Dim client = site.NewClient()
        ' Sign-in answers 302 once it stores the code in the session, and the client keeps the
        ' session cookie for later requests.
        Assert.Equal(HttpStatusCode.Found, Post(client, "/Login.aspx", "UserCode", "D042").StatusCode)
        Return client
    End Function

    <Fact>
    Public Sub VisitorWithNoSessionIsSentToSignIn()
        Dim response = site.NewClient().GetAsync(Home).Result
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        Assert.Equal("/Login.aspx", response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub HomeScreenShowsTheModuleDatesAndUser()
        Dim response = SignedIn().GetAsync(Home & "?App=&DModule=GS&callTo=it's").Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Dim page = response.Content.ReadAsStringAsync().Result
        For Each expected In {"/javascript/jquery/jquery.min.js", "function SetDocScreen(screen)", "else if ('GS' == ""GS"")", "SetDocScreen('it\u0027s')",
                              Date.Today.ToString("dd MMM yyyy"), Date.Today.ToString("dd-MM-yyyy"), Date.Today.ToString("dd/MM/yyyy"), "text('D042')"}
            Assert.Contains(expected, page)
        Next
    End Sub

    <Fact>
    Public Sub PostbackSkipsTheSessionCheck()
        Dim page = SignedIn().GetStringAsync(Home).Result
        ' The view state comes from a signed-in page but is posted by a client with no session, so
        ' an OK answer shows the postback did not redirect.
        Dim viewState = Text.RegularExpressions.Regex.Match(page, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
        Assert.Equal(HttpStatusCode.OK, Post(site.NewClient(), Home, "__VIEWSTATE", viewState).StatusCode)
    End Sub

    <Fact>
    Public Sub MarkupInTheQueryIsRefused()
        ' Markup in a query value must make the request fail with 500 instead of returning the
        ' page.
        Assert.Equal(HttpStatusCode.InternalServerError, SignedIn().GetAsync(Home & "?App=<b>").Result.StatusCode)
    End Sub
End Class
