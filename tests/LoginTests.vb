''' <summary>
''' Checks the login flow against the running site through the shared Site fixture. A protected page
''' sends an anonymous browser to login.aspx, and after a good login the browser is sent back to the
''' page it first asked for. A wrong password and an empty password each keep the browser on
''' login.aspx with their own message. A remember-me cookie logs in a second client that has no
''' session cookie. Each test makes its own HttpClient, so no cookies are shared between tests.
''' </summary>
<Collection("Site")>
Public Class LoginTests

    Private ReadOnly Site As Site

    Public Sub New(ByVal site As Site)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub PageNeedingLoginRedirectsThenLoginReturnsThere()
        Dim browser = Site.Browser(Nothing)
        Dim r = Site.Get(browser, "MailingListadd.aspx")
        ' Page reads the URL of the last request after redirects were followed, so login.aspx here
        ' means the site redirected.
        Assert.Equal("login.aspx", Site.Page(r))
        r = Site.Post(browser, "login.aspx", "username", "admin", "password", "admin")
        Assert.Equal("MailingListadd.aspx", Site.Page(r))
    End Sub

    <Fact>
    Public Sub WrongPasswordAndEmptyFieldStayWithMessage()
        Dim browser = Site.Browser(Nothing)
        Dim r = Site.Post(browser, "login.aspx", "username", "admin", "password", "wrong")
        Assert.Equal("login.aspx", Site.Page(r))
        Assert.Contains("Incorrect user name or password", Site.Text(r))
        r = Site.Post(browser, "login.aspx", "username", "admin", "password", "")
        Assert.Equal("login.aspx", Site.Page(r))
        Assert.Contains("Please enter user name and password", Site.Text(r))
    End Sub

    <Fact>
    Public Sub RememberMeCookieLogsInANewSession()
        ' The handler is built here so its cookies can be read after the login post.
        Dim handler As New HttpClientHandler With {.CookieContainer = New CookieContainer()}
        Dim browser As New HttpClient(handler) With {.BaseAddress = New Uri(Site.Url)}
        Site.Post(browser, "login.aspx", "username", "admin", "password", "admin", "rememberme", "1")
        Dim fresh As New CookieContainer()
        For Each c As Cookie In handler.CookieContainer.GetAllCookies()
            ' Every cookie except the session cookie is copied, so the new client is like a new
            ' session that holds only the remember-me cookie.
            If Not c.Name.StartsWith("ASP.NET_SessionId") Then fresh.Add(c)
        Next
        Dim other As New HttpClient(New HttpClientHandler With {.CookieContainer = fresh}) With {.BaseAddress = New Uri(Site.Url)}
        Assert.Equal("MailingListadd.aspx", Site.Page(Site.Get(other, "MailingListadd.aspx")))
    End Sub
End Class
