''' <summary>
''' Covers secure/SearchUsers.aspx: the anonymous redirect, searching by account, first and last
''' name with a row limit, sorting and paging, and the one-click reset with its settings and grant
''' check. Search submits all four boxes and then reads the grid through Rows, which reduces each
''' row to its name, on or off, and the ticked state letters. Some tests change the directory copy
''' or the policy after a search, to show results kept from that search or grants checked again at
''' reset time. Log checks index the lines appended after a counted starting length.
''' </summary>
Public Class SearchUsersTests
    Inherits SiteTest

    ''' <summary>The rows of the results grid: user name, whether the row is enabled, and the state boxes ticked.</summary>
    Private Shared Function Rows(ByVal browser As Browser) As List(Of String)
        Dim found As New List(Of String)
        ' Group 1 matches only for a row with the aspNetDisabled class, which becomes off; group 2
        ' is the user name span, and group 3 is the rest of the row, searched for checkboxes.
        For Each row As Match In Regex.Matches(browser.Html, "<tr( class=""aspNetDisabled"")?>\s*<td[^>]*><span id=""[^""]*lblUserName[^""]*""[^>]*>([^<]*)</span>(.*?)</tr>", RegexOptions.Singleline)
            Dim boxes As MatchCollection = Regex.Matches(row.Groups(3).Value, "<input [^>]*type=""checkbox""[^>]*>")
            Dim states As String = ""
            For i As Integer = 0 To boxes.Count - 1
                ' Ticked boxes map by position to L, E, X and P, so carol's LE means the first two
                ' are checked; a fifth box would index past the array and throw.
                If boxes(i).Value.Contains("checked=""checked""") Then states &= {"L", "E", "X", "P"}(i)
            Next
            found.Add(row.Groups(2).Value & If(row.Groups(1).Success, " off ", " on ") & states)
        Next
        Return found
    End Function

    Private Shared Function Search(ByVal browser As Browser, ByVal user As String, ByVal first As String, ByVal last As String, ByVal limit As String) As List(Of String)
        ' All four boxes are posted each time, so an empty argument clears whatever the previous
        ' search typed.
        browser.Submit("btnSearch", "txtUserName", user, "txtFirstName", first, "txtLastName", last, "txtLimit", limit)
        Return Rows(browser)
    End Function

    <Fact>
    Public Sub AnonymousIsSentToLogin()
        Dim browser As New Browser()
        browser.Open("secure/SearchUsers.aspx")
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ShowsStatesAndEnablesGrantedRows()
        ' Help Desk is granted OU:Sales and helpdesk is granted Group:Engineering Staff; the
        ' administrator and helpdesk rows come out off, the other seven on.
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Sales", "User:helpdesk", "Group:Engineering Staff")
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/SearchUsers.aspx")
        ' Limit 100 returns all nine accounts, five to a page, leaving four for page 2.
        Assert.Equal({"administrator off E", "alice on E", "bob on ", "carol on LE", "dave on EX"}, Search(browser, "", "", "", "100"))
        Assert.Equal("9 Records found.", browser.Text("lblRowCount"))
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Page$2")
        Assert.Equal({"erin on EP", "frank on E", "gina on L", "helpdesk off E"}, Rows(browser))
    End Sub

    <Fact>
    Public Sub SearchesByNamesAndLimit()
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/SearchUsers.aspx")
        ' No policy is written here, so every row is expected off.
        Assert.Equal({"carol off LE"}, Search(browser, "carol", "", "", "100"))
        ' Names take * wildcards: g* on the first name finds gina, and *s on the last name finds
        ' three accounts.
        Assert.Equal({"gina off L"}, Search(browser, "", "g*", "", "100"))
        Assert.Equal({"alice off E", "dave off EX", "erin off EP"}, Search(browser, "", "", "*s", "100"))
        Assert.Equal({"administrator off E", "alice off E"}, Search(browser, "", "", "", "2"))
        ' A name with a stray parenthesis finds nothing and reports zero records.
        Assert.Empty(Search(browser, "a*(b", "", "", "100"))
        Assert.Equal("0 Records found!", browser.Text("lblRowCount"))
        ' An empty limit is refused with a message.
        Search(browser, "", "", "", "")
        Assert.Equal("Limit must be a whole number.", browser.Text("ContentPlaceHolder1_lblError"))
    End Sub

    <Fact>
    Public Sub SortsCachedResults()
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/SearchUsers.aspx")
        Search(browser, "", "", "*s", "100")
        ' The directory changes after the search, yet sorting shows the same three rows, ascending
        ' on the first click and descending on the second.
        IO.File.WriteAllText(SiteFixture.DirectoryCopy, IO.File.ReadAllText(SiteFixture.DirectoryCopy).Replace("sn: Adams", "sn: Adamz"))
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$User Name")
        Assert.Equal({"alice off E", "dave off EX", "erin off EP"}, Rows(browser))
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$User Name")
        Assert.Equal({"erin off EP", "dave off EX", "alice off E"}, Rows(browser))
        ' A new search keeps the descending sort, so page 1 starts at helpdesk and page 2 ends at
        ' administrator.
        Assert.Equal({"helpdesk", "gina", "frank", "erin", "dave"}, Search(browser, "", "", "", "100").Select(Function(row) row.Split(" "c)(0)))
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Page$2")
        Assert.Equal({"carol", "bob", "alice", "administrator"}, Rows(browser).Select(Function(row) row.Split(" "c)(0)))
    End Sub

    <Fact>
    Public Sub OneClickResetEnablesUnlocksAndResets()
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Sales")
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/SearchUsers.aspx")
        Search(browser, "gina", "", "", "100")
        Dim logged As Integer = SiteFixture.LogLines().Length
        ' The single gina row is ctl02; the one-click reset is expected to enable, unlock and
        ' reset in that order, one log line each, and to set pwdLastSet to 0.
        browser.Submit("GridView1$ctl02$btnOCReset")
        Assert.Equal("Reset Successful for gina", browser.Text("lblOCRError"))
        Assert.Equal({"gina on E"}, Rows(browser))
        Assert.Equal("512", SiteFixture.DirectoryValue("gina", "userAccountControl"))
        Assert.Equal("0", SiteFixture.DirectoryValue("gina", "pwdLastSet"))
        Dim lines As String() = SiteFixture.LogLines()
        Assert.EndsWith(",helpdesk,Enable Account,gina", lines(logged))
        Assert.EndsWith(",helpdesk,Unlock Account,gina", lines(logged + 1))
        Assert.EndsWith(",helpdesk,Reset Password, gina", lines(logged + 2))
        ' gina then signs in with Welcome#2026, the password the one-click reset is expected to
        ' set.
        Assert.EndsWith("/Default.aspx", SignedIn("gina", "Welcome#2026").Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub OneClickResetNeedsGrant()
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Sales")
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/SearchUsers.aspx")
        Search(browser, "bob", "", "", "100")
        ' The grant moves off bob's OU after his row is shown, so the denial shows the grant is
        ' checked again when the button is pressed, and userAccountControl keeps 514.
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Engineering")
        browser.Submit("GridView1$ctl02$btnOCReset")
        Assert.Equal("Access Denied", browser.Text("ContentPlaceHolder1_lblError"))
        Assert.Equal("514", SiteFixture.DirectoryValue("bob", "userAccountControl"))
    End Sub

    <Fact>
    Public Sub OneClickResetSettings()
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Sales")
        ' With OneClickResetForce False, the reset still succeeds but pwdLastSet is not 0; with
        ' OneClickReset False, rows offer the Modify button and no one-click button.
        SiteFixture.WithWebConfig(Function(config) SiteFixture.SetAppSetting(config, "OneClickResetForce", "False"),
            Sub()
                Dim browser As Browser = HelpDesk()
                browser.Open("secure/SearchUsers.aspx")
                Search(browser, "alice", "", "", "100")
                browser.Submit("GridView1$ctl02$btnOCReset")
                Assert.Equal("Reset Successful for alice", browser.Text("lblOCRError"))
                Assert.NotEqual("0", SiteFixture.DirectoryValue("alice", "pwdLastSet"))
            End Sub)
        SiteFixture.WithWebConfig(Function(config) SiteFixture.SetAppSetting(config, "OneClickReset", "False"),
            Sub()
                Dim browser As Browser = HelpDesk()
                browser.Open("secure/SearchUsers.aspx")
                Search(browser, "alice", "", "", "100")
                Assert.Contains("btnResetForm", browser.Html)
                Assert.False(browser.Html.Contains("btnOCReset"))
            End Sub)
    End Sub

End Class
