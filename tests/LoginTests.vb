''' <summary>
''' Exercises login.aspx and endsession.aspx through a Browser that keeps its session between calls.
''' The tests cover the credential check, return URLs after sign-in, the MaskPassword setting and
''' sign-out. A web.config change is made only inside SiteFixture.WithWebConfig, and the page checks
''' for it run within that call.
''' </summary>
Public Class LoginTests
    Inherits SiteTest

    <Fact>
    Public Sub SignsInAdministratorAndRefusesWrongPassword()
        Dim browser As New Browser()
        browser.SignIn("administrator", "wrong")
        Assert.Equal("Invalid UserID and Password", browser.Text("ContentPlaceHolder1_lblError"))
        browser.SignIn("administrator", "Adm1n#Pass")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        Assert.Equal("administrator", browser.Text("lblUser"))
    End Sub

    <Fact>
    Public Sub ReturnUrlLandsOnRequestedPage()
        Dim browser As New Browser()
        ' An anonymous request for a secure page lands on the login form with a message, and the
        ' next sign-in goes back to the page that was asked for.
        browser.Open("secure/SearchUsers.aspx")
        Assert.Equal("Please log in to access secure page.", browser.Text("ContentPlaceHolder1_lblError"))
        browser.Submit("btnLogin", "txtUserID", "helpdesk", "txtPassword", "Help#Desk1")
        Assert.Equal("/secure/SearchUsers.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub SignedInUserIsSentOn()
        Dim browser As Browser = HelpDesk()
        ' A signed-in user opening login.aspx is sent on at once: to Default.aspx when there is no
        ' ReturnUrl, to a local ReturnUrl, and to Default.aspx when ReturnUrl starts with two
        ' slashes and names another host.
        browser.Open("login.aspx")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        browser.Open("login.aspx?ReturnUrl=%2fsecure%2fSearchUsers.aspx")
        Assert.Equal("/secure/SearchUsers.aspx", browser.Url.AbsolutePath)
        browser.Open("login.aspx?ReturnUrl=%2f%2fexample.org%2f")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub MaskPasswordSwitchesPasswordBox()
        Dim browser As New Browser()
        browser.Open("login.aspx")
        Assert.Equal("password", browser.TagAttribute("txtPassword", "type"))
        SiteFixture.WithWebConfig(Function(config) SiteFixture.SetAppSetting(config, "MaskPassword", "no"),
            Sub()
                browser.Open("login.aspx")
                Assert.Equal("text", browser.TagAttribute("txtPassword", "type"))
            End Sub)
    End Sub

    <Fact>
    Public Sub EndSessionSignsOut()
        Dim browser As Browser = HelpDesk()
        browser.Open("endsession.aspx")
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
        ' The redirect keeps the secure page as Returnurl, yet opening that page again still leads
        ' to login, so the session has ended.
        Assert.Contains("Returnurl=secure/SearchUsers.aspx", browser.Url.Query)
        Assert.Equal("Guest", browser.Text("lblUser"))
        browser.Open("secure/SearchUsers.aspx")
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
    End Sub

End Class
