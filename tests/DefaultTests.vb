''' <summary>
''' Checks which image buttons on Default.aspx are enabled for the administrator, the help desk and
''' an anonymous visitor, and that each enabled button leads to its page. Reset rights come from the
''' policy file, rewritten with SiteFixture.WritePolicy as entity and permission pairs. After each
''' rewrite the test reopens Default.aspx before checking the buttons again.
''' </summary>
Public Class DefaultTests
    Inherits SiteTest

    <Fact>
    Public Sub AdministratorOpensEveryPage()
        Dim pages As New Dictionary(Of String, String) From {
            {"ImageButton2", "/ChangePassword.aspx"}, {"ImageButton3", "/validateuser.aspx"}, {"ImageButton4", "/settings.aspx"},
            {"ImageButton5", "/secure/ViewLog.aspx"}, {"ImageButton6", "/secure/SearchUsers.aspx"}, {"ImageButton7", "/secure/Permissions.aspx"}}
        ' With a grant on file, all six buttons, ImageButton6 included, must be enabled for the
        ' administrator.
        SiteFixture.WritePolicy("Group:Domain Admins", "OU:Sales")
        Dim browser As Browser = Administrator()
        For Each page As KeyValuePair(Of String, String) In pages
            ' Default.aspx is reopened on each pass because the previous Submit navigated away
            ' from it.
            browser.Open("Default.aspx")
            Assert.True(IsEnabled(browser, page.Key), page.Key)
            browser.Submit(page.Key)
            Assert.Equal(page.Value, browser.Url.AbsolutePath)
        Next
    End Sub

    <Fact>
    Public Sub ResetRightsComeFromPolicyFile()
        Dim browser As Browser = HelpDesk()
        Assert.True(IsEnabled(browser, "ImageButton2"))
        Assert.True(IsEnabled(browser, "ImageButton3"))
        For Each adminButton As String In {"ImageButton4", "ImageButton5", "ImageButton7"}
            Assert.False(IsEnabled(browser, adminButton), adminButton)
        Next
        Assert.False(IsEnabled(browser, "ImageButton6"))
        ' A grant for another user leaves helpdesk without ImageButton6; a grant naming helpdesk
        ' directly, or naming its Help Desk group even on another OU, enables it.
        SiteFixture.WritePolicy("User:alice", "OU:Sales")
        browser.Open("Default.aspx")
        Assert.False(IsEnabled(browser, "ImageButton6"))
        SiteFixture.WritePolicy("User:helpdesk", "OU:Sales")
        browser.Open("Default.aspx")
        Assert.True(IsEnabled(browser, "ImageButton6"))
        SiteFixture.WritePolicy("Group:Help Desk", "OU:Engineering")
        browser.Open("Default.aspx")
        Assert.True(IsEnabled(browser, "ImageButton6"))
    End Sub

    <Fact>
    Public Sub VisitorGetsNoAdministratorOrResetRights()
        Dim browser As New Browser()
        browser.Open("Default.aspx")
        For Each button As String In {"ImageButton4", "ImageButton5", "ImageButton6", "ImageButton7"}
            Assert.False(IsEnabled(browser, button), button)
        Next
    End Sub

End Class
