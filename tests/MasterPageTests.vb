Imports System.Globalization
Imports Microsoft.Win32

''' <summary>
''' Checks what every page shows through the master page: version, user, remaining evaluation days,
''' the serial number check and the home and log-out controls.
''' </summary>
Public Class MasterPageTests
    Inherits SiteTest

    <Fact>
    Public Sub LoginPageShowsVersionGuestAndEvaluation()
        Dim browser As New Browser()
        browser.Open("login.aspx")
        Assert.Equal("1.5", browser.Text("lblVersion"))
        Assert.Equal("Guest", browser.Text("lblUser"))
        Assert.StartsWith("Evaluation version(Days left", browser.Text("lblDemo"))
    End Sub

    ''' <summary>
    ''' Runs the action with the evaluation record set to the given date and day counter; the site is
    ''' restarted afterwards, since Mono keeps a registry key that the page leaves open.
    ''' </summary>
    Private Shared Sub WithEvaluation(ByVal day As Date, ByVal counter As Integer, ByVal action As Action)
        ' One page load happens before the record is swapped, so that load sees the saved record
        ' and only loads inside the action see the test record.
        Call New Browser().Open("login.aspx")
        Dim engine As New CryptoEngine.CryptoEngine.Engine()
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\ADSDATA", True)
            ' The current value is kept, so the Finally block can restore it even when the
            ' action's assertions fail.
            Dim saved As Object = key.GetValue("RootData")
            Try
                ' The record is the date in invariant-culture dd-MMM-yyyy form, two pipes and the
                ' day counter, encrypted by the Engine.
                key.SetValue("RootData", engine.EncryptData(day.ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture) & "||" & counter))
                key.Flush()
                action()
            Finally
                key.SetValue("RootData", saved)
                key.Flush()
                SiteFixture.RunStart("")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EvaluationCountsEachDayOnce()
        ' Yesterday with counter 5: the first load shows 30 - 5 = 25 days and counts today, so the
        ' next two loads show 24 and do not count again.
        WithEvaluation(Date.Today.AddDays(-1), 5,
            Sub()
                Dim browser As New Browser()
                Dim shown As New List(Of String)
                For i As Integer = 1 To 3
                    browser.Open("login.aspx")
                    shown.Add(browser.Text("lblDemo"))
                Next
                Assert.Equal({"Evaluation version(Days left 25)", "Evaluation version(Days left 24)", "Evaluation version(Days left 24)"}, shown)
            End Sub)
    End Sub

    <Fact>
    Public Sub EvaluationEndsAfterThirtyDays()
        ' With counter 30, no days are left; the login label still renders, but validateuser.aspx
        ' shows the expiry message in place of its form.
        WithEvaluation(Date.Today.AddDays(-1), 30,
            Sub()
                Dim browser As New Browser()
                browser.Open("login.aspx")
                Assert.Equal("Evaluation version(Days left 0)", browser.Text("lblDemo"))
                browser.Open("validateuser.aspx")
                Assert.Equal("Your evaluation period has expired!", browser.Text("ctl00_lblError"))
                Assert.False(browser.Html.Contains("txtUserID"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SerialNumberIsRefused()
        ' A serial number the site rejects replaces the login form with an error.
        SiteFixture.WithWebConfig(Function(config) SiteFixture.SetAppSetting(config, "SerialNumber", "ABCD-1234-EFGH"),
            Sub()
                Dim browser As New Browser()
                browser.Open("login.aspx")
                Assert.Equal("Invalid Serial Number", browser.Text("ctl00_lblError"))
                Assert.False(browser.Html.Contains("txtUserID"))
            End Sub)
    End Sub

    <Fact>
    Public Sub HomeButtonAndLogOut()
        Dim browser As Browser = Administrator()
        browser.Open("ChangePassword.aspx")
        ' ImageButton1 sits on the master page, so its posted name carries the ctl00$ prefix;
        ' LoginStatus1$ctl00 is the log-out link, posted back by name.
        browser.Submit("ctl00$ImageButton1")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        Assert.Equal("administrator", browser.Text("lblUser"))
        browser.PostBack("LoginStatus1$ctl00")
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
        Assert.Equal("Guest", browser.Text("lblUser"))
        browser.Open("secure/SearchUsers.aspx")
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
    End Sub

End Class
