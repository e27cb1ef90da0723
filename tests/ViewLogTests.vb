Imports System.IO

Public Class ViewLogTests
    Inherits SiteTest

    ''' <summary>
    ''' Despite its name, returns the cells of the given column, 1 to 4, from every row whose first
    ''' four cells are plain td elements, in page order.
    ''' </summary>
    Private Shared Function FirstColumn(ByVal browser As Browser, ByVal column As Integer) As List(Of String)
        Dim cells As New List(Of String)
        ' Singleline lets .*? span line breaks inside a cell; header rows made of th cells do not
        ' match.
        For Each row As Match In Regex.Matches(browser.Html, "<tr>\s*<td>(.*?)</td><td>(.*?)</td><td>(.*?)</td><td>(.*?)</td>", RegexOptions.Singleline)
            cells.Add(row.Groups(column).Value)
        Next
        Return cells
    End Function

    <Fact>
    Public Sub AdministratorSortsAndPagesLog()
        ' The existing log is kept and written back in Finally, so this test leaves it as it found
        ' it.
        Dim saved As String() = SiteFixture.LogLines()
        Try
            Dim lines As New List(Of String)
            ' User numbers are zero-padded, so sorting by name as text gives the same order as the
            ' numbers, user01 to user25.
            For i As Integer = 1 To 25
                lines.Add("12/16/2026 10:" & i.ToString("00") & ":00,user" & i.ToString("00") & ",Unlock Account,target" & i)
            Next
            File.WriteAllLines(SiteFixture.ActionLog, lines)
            Dim browser As Browser = Administrator()
            browser.Open("secure/ViewLog.aspx")
            ' 25 lines are written but 20 rows show, so the grid pages at 20.
            Assert.Equal(20, FirstColumn(browser, 2).Count)
            Assert.Equal({"12/16/2026 10:01:00", "user01", "Unlock Account", "target1"}, {1, 2, 3, 4}.Select(Function(c) FirstColumn(browser, c)(0)))
            browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$User Name")
            ' The second sort request on the same column reverses the first, giving descending
            ' order with user25 on top.
            browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$User Name")
            Assert.Equal("user25", FirstColumn(browser, 2)(0))
            browser.PostBack("GridView1", "__EVENTARGUMENT", "Page$2")
            ' Descending, page 1 holds user25 to user06, leaving the last five rows for page 2.
            Assert.Equal({"user05", "user04", "user03", "user02", "user01"}, FirstColumn(browser, 2))
        Finally
            File.WriteAllLines(SiteFixture.ActionLog, saved)
        End Try
    End Sub

    <Fact>
    Public Sub OthersAreDenied()
        Dim browser As Browser = HelpDesk()
        browser.Open("secure/ViewLog.aspx")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        Assert.Equal("Access Denied!", browser.Text("ContentPlaceHolder1_lblError"))
        Dim saved As String() = SiteFixture.LogLines()
        Try
            File.WriteAllLines(SiteFixture.ActionLog, {"12/16/2026 10:00:00,administrator,Unlock Account,secretTarget"})
            Dim page As Browser = Administrator()
            page.Open("secure/ViewLog.aspx")
            ' The help desk posts back the administrator's rendered grid; the response must not
            ' reveal the log entry's target.
            browser = HelpDeskOn(page)
            browser.PostBack("GridView1", "__EVENTARGUMENT", "Sort$User Name")
            Assert.DoesNotContain("secretTarget", browser.Html)
        Finally
            File.WriteAllLines(SiteFixture.ActionLog, saved)
        End Try
    End Sub

End Class
