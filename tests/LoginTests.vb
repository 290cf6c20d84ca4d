''' <summary>Issue "Log in": the login page puts the agent into the session; refusals set none.</summary>
<Collection("site")>
Public Class LoginTests
    Private ReadOnly pSite As Site

    Public Sub New(site As Site)
        pSite = site
    End Sub

    ''' <summary>
    ''' The login page is fetched first so the post carries its hidden fields; the login form's
    ''' field names carry no prefix.
    ''' </summary>
    Friend Shared Function LogIn(browser As Browser, loginName As String, password As String) As SiteResponse
        Dim page = browser.Get("/editor/builder/login.aspx")
        Return browser.PostBack("/editor/builder/login.aspx", page, New Dictionary(Of String, String) From {
            {"txt_loginName", loginName}, {"txt_loginPsw", password}, {"btn_login", "Login"}})
    End Function

    <Fact>
    Public Sub TheDefaultLoginGoesToTheSchemes()
        Dim browser As New Browser(pSite)
        browser.Get("/index.aspx")

        Dim r = LogIn(browser, "admin", "admin")

        ' A successful login answers with a redirect rather than a page.
        Assert.Equal(302, r.Status)
        Assert.EndsWith("/editor/phone_params/schemes.aspx", r.Header("Location"))
        ' This session cookie carries the logged-in session to later requests.
        Assert.NotNull(browser.Cookie("ASP.NET_SessionId"))
    End Sub

    <Theory>
    <InlineData("admin", "wrong")>
    <InlineData("", "admin")>
    Public Sub AWrongOrEmptyLoginShowsTheMessage(loginName As String, password As String)
        Dim browser As New Browser(pSite)
        browser.Get("/index.aspx")

        Dim r = LogIn(browser, loginName, password)

        ' A refusal renders the login page again, with its message.
        Assert.Equal(200, r.Status)
        Assert.Contains("Wrong login name or password!", r.Text)
    End Sub

    <Fact>
    Public Sub TheErrorPageLinksToTheLogin()
        Dim r = New Browser(pSite).Get("/editor/builder/error.aspx")

        Assert.Equal(200, r.Status)
        Assert.Contains("login.aspx", r.Text)
    End Sub
End Class
