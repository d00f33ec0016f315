''' <summary>
''' Signs in through login.aspx with a Browser, then checks the redirect, the .MONOAUTH ticket
''' cookie and the row written to svc_access_logs for right and wrong credentials. The passwords
''' contain non-ASCII letters, so their encoding is part of every check.
''' </summary>
<Collection("site")>
Public Class LoginTests
    Private ReadOnly site As Site

    Public Sub New(ByVal site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub RightPasswordSignsInAndLandsOnTheSearchPage()
        site.AddUser("alice", "right pässword")
        Dim browser As New Browser(site)
        Dim login As Page = browser.Get("login.aspx")
        ' These are the default colours, which SearchTests restores after changing them.
        Assert.Contains("background-color:#FFFFFF; color:#000033", login.Body)

        Dim signedIn As Page = browser.Click(login, "btnLogin", "txtUserName", "alice", "txtPassword", "right pässword")
        Assert.Equal(HttpStatusCode.Found, signedIn.Status)
        Dim ticket As Cookie = browser.Cookies.GetCookies(signedIn.Url)(".MONOAUTH")
        Assert.NotEmpty(ticket.Value)
        ' DateTime.MinValue marks a session cookie: without PersistCookie, the ticket has no
        ' expiry.
        Assert.Equal(DateTime.MinValue, ticket.Expires)
        ' Two redirects lie between the login post and the search page.
        Dim search As Page = browser.Follow(browser.Follow(signedIn))
        Assert.EndsWith("/SearchAttributes_pri.aspx?lang=pri", search.Url.ToString())
        Assert.Contains("Welcome alice", search.Body)
        Assert.Equal("Y", site.Sql("SELECT login_successful_flag FROM svc_access_logs WHERE login_username = 'alice'").Rows(0)(0))

        Dim persistent As New Browser(site)
        ' Posts the login page fetched by the first browser again, this time with PersistCookie
        ' ticked, which gives the ticket a future expiry.
        persistent.Click(login, "btnLogin", "txtUserName", "alice", "txtPassword", "right pässword", "PersistCookie", "on")
        Assert.True(persistent.Cookies.GetCookies(signedIn.Url)(".MONOAUTH").Expires > DateTime.Now)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrUnknownUserIsRefused()
        site.AddUser("bob", "right pässword")
        Dim browser As New Browser(site)
        Dim login As Page = browser.Get("login.aspx")

        ' This password differs from the stored one in a single letter.
        Dim wrongPassword As Page = browser.Click(login, "btnLogin", "txtUserName", "bob", "txtPassword", "right pøssword")
        Assert.Equal(HttpStatusCode.OK, wrongPassword.Status)
        Assert.Contains("Invalid Credentials: Password is incorrect", wrongPassword.Body)
        Assert.Equal("N", site.Sql("SELECT login_successful_flag FROM svc_access_logs WHERE login_username = 'bob'").Rows(0)(0))

        Dim unknownUser As Page = browser.Click(login, "btnLogin", "txtUserName", "nobody", "txtPassword", "right password")
        Assert.Contains("Invalid Credentials: Username is incorrect", unknownUser.Body)
        ' .MONOAUTH would hold a ticket if either refused attempt had signed in.
        Assert.Null(browser.Cookies.GetCookies(login.Url)(".MONOAUTH"))
    End Sub
End Class
