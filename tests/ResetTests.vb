''' <summary>
''' Tests secure/reset.aspx, reached through the Modify button of a SearchUsers result, for
''' unlocking, enabling, resetting and random passwords. Results are read back with
''' SiteFixture.DirectoryValue, or by signing in with SignedIn. Modify writes the same policy before
''' signing in, so every test runs under the same grants. It also asserts the landing page, so each
''' test body starts on the form for its account.
''' </summary>
Public Class ResetTests
    Inherits SiteTest

    ''' <summary>Opens reset.aspx as the help desk for the given user, through the Modify button of SearchUsers.</summary>
    Private Shared Function Modify(ByVal account As String) As Browser
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Sales", "Group:Help Desk", "Group:Help Desk")
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/SearchUsers.aspx")
        browser.Submit("btnSearch", "txtUserName", account, "txtLimit", "10")
        ' GridView1$ctl02 names the first data row, so the search by full account name must put
        ' the wanted account there.
        browser.Submit("GridView1$ctl02$btnResetForm")
        Assert.Equal("/secure/reset.aspx", browser.Url.AbsolutePath)
        Assert.Equal("Modify User " & account, browser.Text("ContentPlaceHolder1_lblUser"))
        Return browser
    End Function

    <Fact>
    Public Sub UnlocksLockedUser()
        Dim browser As Browser = Modify("carol")
        ' carol is locked, so only Unlock is offered; bob, in the next test, is disabled, so only
        ' Enable is.
        Assert.True(IsEnabled(browser, "btnUnlock"))
        Assert.False(IsEnabled(browser, "btnEnable"))
        browser.Submit("btnUnlock")
        Assert.Equal("Unlock Successfull!", browser.Text("lblStatus"))
        Assert.Equal("0", SiteFixture.DirectoryValue("carol", "lockoutTime"))
        Assert.Equal("512", SiteFixture.DirectoryValue("carol", "userAccountControl"))
    End Sub

    <Fact>
    Public Sub EnablesDisabledUser()
        Dim browser As Browser = Modify("bob")
        Assert.False(IsEnabled(browser, "btnUnlock"))
        Assert.True(IsEnabled(browser, "btnEnable"))
        browser.Submit("btnEnable")
        Assert.Equal("Enable Successfull!", browser.Text("lblStatus"))
        Assert.Equal("512", SiteFixture.DirectoryValue("bob", "userAccountControl"))
    End Sub

    <Fact>
    Public Sub ResetsPassword()
        Dim browser As Browser = Modify("alice")
        Assert.Equal("Policy: Domain: ", browser.Text("lblPolicy"))
        ' The new password boxes are absent until btnChangePW is submitted.
        Assert.False(browser.Html.Contains("txtNewPassword"))
        browser.Submit("btnChangePW")
        browser.Submit("btnResetPW", "txtNewPassword", "Fresh#2026", "txtcnfPassword", "Fresh#2027")
        Assert.Equal("Password Confirmation does not match!", browser.Text("lblStatus"))
        browser.Submit("btnResetPW", "txtNewPassword", "weak", "txtcnfPassword", "weak")
        Assert.Contains("2. Be at least 7 characters in length.", browser.Text("lblStatus"))
        browser.Submit("btnChangePW")
        ' With chk1 on, pwdLastSet becomes 0; with chk1 sent as Nothing, it holds a current file
        ' time, checked against five minutes ago, and the new password signs in.
        browser.Submit("btnResetPW", "txtNewPassword", "Fresh#2026", "txtcnfPassword", "Fresh#2026", "chk1", "on")
        Assert.Equal("Password Reset Successfull!", browser.Text("lblStatus"))
        Assert.Equal("0", SiteFixture.DirectoryValue("alice", "pwdLastSet"))
        browser.Submit("btnChangePW")
        browser.Submit("btnResetPW", "txtNewPassword", "Fresh#2028", "txtcnfPassword", "Fresh#2028", "chk1", Nothing)
        Assert.Equal("Password Reset Successfull!", browser.Text("lblStatus"))
        Assert.True(Long.Parse(SiteFixture.DirectoryValue("alice", "pwdLastSet")) > Date.UtcNow.AddMinutes(-5).ToFileTimeUtc())
        Assert.EndsWith("/Default.aspx", SignedIn("alice", "Fresh#2028").Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub RandomPasswordMeetsUsersPolicy()
        Dim browser As Browser = Modify("helpdesk")
        Assert.Equal("Policy: PSO: HelpDeskPSO", browser.Text("lblPolicy"))
        browser.Submit("btnChangePW")
        browser.Submit("btnRandom")
        ' The generated password is read from the new password box and must match the status;
        ' resetting with it and signing in shows it satisfies the PSO policy shown.
        Dim password As String = browser.TagAttribute("txtNewPassword", "value")
        Assert.Equal("The Random Password Generated is: " & password, browser.Text("lblStatus"))
        browser.Submit("btnResetPW")
        Assert.Equal("Password Reset Successfull!", browser.Text("lblStatus"))
        Assert.EndsWith("/Default.aspx", SignedIn("helpdesk", password).Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub UnlockAndEnableOfVanishedUserFail()
        Dim browser As Browser = Modify("gina")
        ' Renaming gina in the directory copy after the form opened makes both actions fail, each
        ' status starting with its failure text and an opening parenthesis.
        IO.File.WriteAllText(SiteFixture.DirectoryCopy, IO.File.ReadAllText(SiteFixture.DirectoryCopy).Replace("sAMAccountName: gina", "sAMAccountName: gina2"))
        browser.Submit("btnUnlock")
        Assert.StartsWith("Unlock Unsuccessfull! (", browser.Text("lblStatus"))
        browser.Submit("btnEnable")
        Assert.StartsWith("Enable Unsuccessfull! (", browser.Text("lblStatus"))
    End Sub

    <Fact>
    Public Sub WithoutSelectedUserGoesBackToSearch()
        Dim browser As Browser = HelpDesk()
        ' Opening reset.aspx without choosing a user sends the browser back to the search page.
        browser.Open("secure/reset.aspx")
        Assert.Equal("/secure/SearchUsers.aspx", browser.Url.AbsolutePath)
    End Sub

End Class
