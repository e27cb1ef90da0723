Imports System.IO

Public Class PermissionsTests
    Inherits SiteTest

    ''' <summary>
    ''' Returns the option texts, in page order, of the select whose id ends in an underscore plus
    ''' list; when no such select exists, the match is empty and so is the list. Texts stay raw
    ''' HTML, not decoded.
    ''' </summary>
    Private Shared Function Options(ByVal browser As Browser, ByVal list As String) As List(Of String)
        Dim items As New List(Of String)
        Dim body As String = Regex.Match(browser.Html, "<select [^>]*id=""[^""]*_" & list & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        For Each item As Match In Regex.Matches(body, "<option[^>]*>([^<]*)</option>")
            items.Add(item.Groups(1).Value)
        Next
        Return items
    End Function

    ''' <summary>
    ''' Reads the page from the grid's id onward and returns the first two cells of each row joined
    ''' by a space, skipping rows whose first cell holds markup. If the grid is absent, IndexOf
    ''' gives -1 and Substring throws.
    ''' </summary>
    Private Shared Function GridRows(ByVal browser As Browser) As List(Of String)
        Dim rows As New List(Of String)
        Dim grid As String = browser.Html.Substring(browser.Html.IndexOf("_GridView1"""))
        ' Only rows whose first two cells are plain td elements match, so header rows are never
        ' returned.
        For Each row As Match In Regex.Matches(grid, "<tr>\s*<td>(.*?)</td><td>(.*?)</td>", RegexOptions.Singleline)
            If Not row.Groups(1).Value.Contains("<") Then rows.Add(row.Groups(1).Value & " " & row.Groups(2).Value)
        Next
        Return rows
    End Function

    <Fact>
    Public Sub OthersAreDenied()
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/Permissions.aspx")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        Assert.Equal("Access Denied!", browser.Text("ContentPlaceHolder1_lblError"))
        Dim page As Browser = Administrator()
        page.Open("secure/Permissions.aspx")
        ' The browser from HelpDeskOn(page) posts the lstUsers choice back on the form the
        ' administrator loaded; the reply must not contain OU:Engineering.
        browser = HelpDeskOn(page)
        browser.PostBack("lstUsers", "lstUsers", "Group:Help Desk")
        Assert.DoesNotContain("OU:Engineering", browser.Html)
    End Sub

    <Fact>
    Public Sub OpensWithoutPolicyAndFilters()
        Dim browser As Browser = Administrator()
        browser.Open("secure/Permissions.aspx")
        ' With no policy, the grid renders one empty row, reported as its two &nbsp; cells joined
        ' by a space.
        Assert.Equal({"&nbsp; &nbsp;"}, GridRows(browser))
        ' Fourteen entities are offered, administrator first, against seven permissions in
        ' ListBox1.
        Assert.Equal(14, Options(browser, "lstUsers").Count)
        Assert.Equal("User:administrator", Options(browser, "lstUsers")(0))
        Assert.Equal(7, Options(browser, "ListBox1").Count)
        ' The letter filters match the first letter after the prefix: H keeps helpdesk and Help
        ' Desk, and S keeps Sales Staff and Sales.
        browser.PostBack("DropDownList1", "DropDownList1", "H")
        Assert.Equal({"User:helpdesk", "Group:Help Desk"}, Options(browser, "lstUsers"))
        browser.PostBack("DropDownList2", "DropDownList2", "S")
        Assert.Equal({"Group:Sales Staff", "OU:Sales"}, Options(browser, "ListBox1"))
    End Sub

    <Fact>
    Public Sub GrantIsSavedAndTakesEffect()
        Dim browser As Browser = Administrator()
        browser.Open("secure/Permissions.aspx")
        browser.PostBack("lstUsers", "lstUsers", "Group:Help Desk")
        ' Select all moves every permission to ListBox2 and Remove all moves them back, so each
        ' list is checked after its move.
        browser.Submit("btnSelectAll")
        Assert.Empty(Options(browser, "ListBox1"))
        Assert.Equal(7, Options(browser, "ListBox2").Count)
        browser.Submit("btnRemoveAll")
        Assert.Empty(Options(browser, "ListBox2"))
        ' Single moves post the chosen option from the source list; after two adds and one
        ' removal, only OU:Sales is left to save.
        browser.Submit("btnSelect", "ListBox1", "OU:Sales")
        browser.Submit("btnSelect", "ListBox1", "Group:Domain Users")
        browser.Submit("btnRemove", "ListBox2", "Group:Domain Users")
        Assert.Equal({"OU:Sales"}, Options(browser, "ListBox2"))
        browser.Submit("btnSave")
        Assert.Equal({"Group:Help Desk OU:Sales"}, GridRows(browser))
        Assert.Contains("<Permission>OU:Sales</Permission>", File.ReadAllText(SiteFixture.PolicyFile))
        ' Saving also writes a schema beside the policy file, with the same name and an .xsd
        ' extension.
        Assert.True(File.Exists(Path.ChangeExtension(SiteFixture.PolicyFile, ".xsd")))

        ' A fresh help desk browser sees the saved grant: its search button is enabled, and
        ' alice's row offers the one-click Unlock & Reset button.
        Dim operatorBrowser As Browser = HelpDesk()
        Assert.True(IsEnabled(operatorBrowser, "ImageButton6"))
        operatorBrowser.Open("secure/SearchUsers.aspx")
        operatorBrowser.Submit("btnSearch", "txtUserName", "alice", "txtLimit", "10")
        Assert.Contains("btnOCReset"" value=""Unlock &amp; Reset"" id=", operatorBrowser.Html)
    End Sub

    <Fact>
    Public Sub SaveAfterLastGrantWentKeepsWorking()
        Dim browser As Browser = Administrator()
        browser.Open("secure/Permissions.aspx")
        browser.PostBack("lstUsers", "lstUsers", "Group:Help Desk")
        browser.Submit("btnSelect", "ListBox1", "OU:Sales")
        browser.Submit("btnSave")
        browser.Open("secure/Permissions.aspx")
        browser.PostBack("lstUsers", "lstUsers", "Group:Help Desk")
        ' Removing the last grant and saving leaves no Permission element; a later grant for
        ' another entity must still save and be the only grid row.
        browser.Submit("btnRemove", "ListBox2", "OU:Sales")
        browser.Submit("btnSave")
        Assert.DoesNotContain("<Permission>", File.ReadAllText(SiteFixture.PolicyFile))
        browser.PostBack("lstUsers", "lstUsers", "User:helpdesk")
        browser.Submit("btnSelect", "ListBox1", "OU:Engineering")
        browser.Submit("btnSave")
        Assert.Equal({"User:helpdesk OU:Engineering"}, GridRows(browser))
    End Sub

    <Fact>
    Public Sub GridSortsAndPages()
        Dim pairs As New List(Of String)
        ' Twelve users, each granted OU:Sales, fill more than the ten rows one grid page shows,
        ' leaving two rows for page 2.
        For i As Integer = 1 To 12
            pairs.Add("User:user" & i.ToString("00"))
            pairs.Add("OU:Sales")
        Next
        SiteFixture.WritePolicy(pairs.ToArray())
        Dim browser As Browser = Administrator()
        browser.Open("secure/Permissions.aspx")
        Assert.Equal(10, GridRows(browser).Count)
        ' Two sort postbacks on EntityName put user12 first; the page 2 postback is then expected
        ' to show user11 and user12.
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$EntityName")
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$EntityName")
        Assert.Equal("User:user12 OU:Sales", GridRows(browser)(0))
        browser.PostBack("GridView1", "__EVENTARGUMENT", "Page$2")
        Assert.Equal({"User:user11 OU:Sales", "User:user12 OU:Sales"}, GridRows(browser))
    End Sub

End Class
