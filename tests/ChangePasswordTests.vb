''' <summary>
''' Drives ChangePassword.aspx through a Browser. It checks which password policy is shown for each
''' account, how a random password leads to a real change, and which status messages explain refused
''' changes. ForUser opens the page and posts back the user name box, and every test starts from
''' that state. One test rewrites the directory copy before loading the page. The change test counts
''' log lines first, so it can index the line the change appends.
''' </summary>
Public Class ChangePasswordTests
    Inherits SiteTest

    Private Shared Function ForUser(ByVal account As String) As Browser
        Dim browser As New Browser()
        browser.Open("ChangePassword.aspx")
        ' Posting back the name box, with its own name as the event target, is what runs the
        ' account lookup; the policy and status labels asserted below are read only after this
        ' postback.
        browser.PostBack("txtUserName", "txtUserName", account)
        Return browser
    End Function

    <Fact>
    Public Sub PolicyShownForUserName()
        Dim browser As Browser = ForUser("helpdesk")
        Assert.Equal("Policy: PSO: HelpDeskPSO", browser.Text("lblPolicy"))
        Assert.Contains("Minimum Password Length :10", browser.Text("lblPasswordReq1"))
        browser = ForUser("alice")
        Assert.Equal("Policy: Domain: ", browser.Text("lblPolicy"))
        Assert.Contains("Minimum Password Length :7<br />Minimum History Length :24<br />Password Complexity :Yes", browser.Text("lblPasswordReq1"))
        ' An unknown account gets a status message and a disabled old-password box instead of
        ' policy text.
        browser = ForUser("nobody")
        Assert.Equal("No user found", browser.Text("lblStatus"))
        Assert.Equal("disabled", browser.TagAttribute("txtPassword", "disabled"))
        ' The UserName query string preselects alice, yet the later postback for helpdesk must
        ' win, so the label shows the PSO policy and not the domain one.
        browser.Open("ChangePassword.aspx?UserName=alice")
        browser.PostBack("txtUserName", "txtUserName", "helpdesk")
        Assert.Equal("Policy: PSO: HelpDeskPSO", browser.Text("lblPolicy"))
    End Sub

    <Fact>
    Public Sub PolicyThatNeverExpiresIsShown()
        Dim never As String = Long.MinValue.ToString()
        ' Both the PSO age and the domain maxPwdAge seeded in the directory copy are replaced with
        ' Long.MinValue, so both policy paths must show TimeSpan.MaxValue.Days for a password that
        ' never expires.
        IO.File.WriteAllText(SiteFixture.DirectoryCopy, IO.File.ReadAllText(SiteFixture.DirectoryCopy).Replace("Age: -25920000000000", "Age: " & never).Replace("maxPwdAge: -36288000000000", "maxPwdAge: " & never))
        Assert.Contains("Maximum Password Age :" & TimeSpan.MaxValue.Days, ForUser("helpdesk").Text("lblPasswordReq1"))
        Assert.Contains("Maximum Password Age :" & TimeSpan.MaxValue.Days, ForUser("alice").Text("lblPasswordReq1"))
    End Sub

    <Fact>
    Public Sub RandomPasswordChangesPassword()
        Dim browser As Browser = ForUser("frank")
        browser.Submit("btnRandom")
        ' The generated password is recovered by stripping the fixed prefix from the status text;
        ' the page also places it in the confirm box, which is checked next.
        Dim password As String = browser.Text("lblStatus").Replace("The Random Password Generated is: ", "")
        Assert.Equal(password, browser.TagAttribute("txtcnfPassword", "value"))
        ' The log length is taken before the change, so the assertion below reads exactly the
        ' first line the change appends.
        Dim logged As Integer = SiteFixture.LogLines().Length
        ' Only the old password is posted here; the new and confirm boxes keep the values the
        ' random button put into the form.
        browser.Submit("btnChangePW", "txtPassword", "Start#123")
        Assert.Equal("Password Change Successfull!", browser.Text("lblStatus"))
        Assert.EndsWith(",frank,Reset Password, frank", SiteFixture.LogLines()(logged))
        ' The typed old password must now fail and the random one succeed, which shows that the
        ' change reached the directory.
        browser.SignIn("frank", "Start#123")
        Assert.Equal("Invalid UserID and Password", browser.Text("ContentPlaceHolder1_lblError"))
        browser.SignIn("frank", password)
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub RefusalsAreExplained()
        Dim browser As Browser = ForUser("alice")
        ' Three refusals in order: a mismatched confirmation with the right old password, a wrong
        ' old password with matching new ones, and a new password that breaks the domain policy,
        ' whose numbered rule list is appended to the status.
        browser.Submit("btnChangePW", "txtPassword", "Start#123", "txtNewPassword", "Better#123", "txtcnfPassword", "Better#124")
        Assert.Equal("Password Confirmation does not match!", browser.Text("lblStatus"))
        browser.Submit("btnChangePW", "txtPassword", "Wrong#123", "txtNewPassword", "Better#123", "txtcnfPassword", "Better#123")
        Assert.Equal("Invalid UserName or Password", browser.Text("lblStatus"))
        browser.Submit("btnChangePW", "txtPassword", "Start#123", "txtNewPassword", "alice#12345", "txtcnfPassword", "alice#12345")
        Assert.StartsWith("Password Change Unsuccessfull!", browser.Text("lblStatus"))
        Assert.Contains("2. Be at least 7 characters in length.", browser.Text("lblStatus"))
    End Sub

End Class
