<Collection("site")>
Public Class LoginTests
    Private ReadOnly site As Site

    Public Sub New(ByVal site As Site)
        Me.site = site
    End Sub

    <Fact>
    Public Sub RightPasswordSignsInAndLandsOnTheSearchPage()
        site.AddUser("alice", "right password")
        Dim browser As New Browser(site)
        Dim login As Page = browser.Get("login.aspx")
        Assert.Contains("background-color:#FFFFFF; color:#000033", login.Body)

        Dim signedIn As Page = browser.Click(login, "btnLogin", "txtUserName", "alice", "txtPassword", "right password")
        Assert.Equal(HttpStatusCode.Found, signedIn.Status)
        Dim ticket As Cookie = browser.Cookies.GetCookies(signedIn.Url)(".MONOAUTH")
        Assert.NotEmpty(ticket.Value)
        Assert.Equal(DateTime.MinValue, ticket.Expires)
        Dim search As Page = browser.Follow(browser.Follow(signedIn))
        Assert.EndsWith("/SearchAttributes_pri.aspx?lang=pri", search.Url.ToString())
        Assert.Contains("Welcome alice", search.Body)

        Dim persistent As New Browser(site)
        persistent.Click(login, "btnLogin", "txtUserName", "alice", "txtPassword", "right password", "PersistCookie", "on")
        Assert.True(persistent.Cookies.GetCookies(signedIn.Url)(".MONOAUTH").Expires > DateTime.Now)
    End Sub

    <Fact>
    Public Sub WrongPasswordOrUnknownUserIsRefused()
        site.AddUser("bob", "right password")
        Dim browser As New Browser(site)
        Dim login As Page = browser.Get("login.aspx")

        Dim wrongPassword As Page = browser.Click(login, "btnLogin", "txtUserName", "bob", "txtPassword", "wrong")
        Assert.Equal(HttpStatusCode.OK, wrongPassword.Status)
        Assert.Contains("Invalid Credentials: Password is incorrect", wrongPassword.Body)

        Dim unknownUser As Page = browser.Click(login, "btnLogin", "txtUserName", "nobody", "txtPassword", "right password")
        Assert.Contains("Invalid Credentials: Username is incorrect", unknownUser.Body)
        Assert.Null(browser.Cookies.GetCookies(login.Url)(".MONOAUTH"))
    End Sub
End Class
