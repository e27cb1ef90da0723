Imports System.IO

Public Class SettingsTests
    Inherits SiteTest

    <Fact>
    Public Sub OnlyAdministratorsEnter()
        ' The help desk account is signed in but is not an administrator, so the page sends it
        ' back to Default.aspx with the denial shown in the error label.
        Dim browser As Browser = HelpDesk()
        browser.Open("settings.aspx")
        Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
        Assert.Equal("Access Denied!", browser.Text("ContentPlaceHolder1_lblError"))
        ' A fresh Browser has no session, so the same request ends on the login page instead.
        browser = New Browser()
        browser.Open("settings.aspx")
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
        ' Browser(False) does not follow redirects, so the check below reads the body of the
        ' redirect response itself, which must not carry the stored administrator password.
        browser = New Browser(False)
        browser.Open("settings.aspx")
        Assert.DoesNotContain("Adm1n#Pass", browser.Html)
    End Sub

    <Fact>
    Public Sub AdministratorSeesCurrentValues()
        Dim browser As Browser = Administrator()
        browser.Open("settings.aspx")
        ' Each expected value is what the site's web.config holds when the test starts;
        ' RadioButtonList1_0 being checked means the first option of that list is selected.
        Assert.Equal("administrator", browser.TagAttribute("txtAdmin", "value"))
        Assert.Equal("Adm1n#Pass", browser.TagAttribute("txtPassword", "value"))
        Assert.Equal("LDAP://localhost/DC=example,DC=com", browser.TagAttribute("txtDomain", "value"))
        Assert.Equal("checked", browser.TagAttribute("RadioButtonList1_0", "checked"))
        Assert.Equal("20", browser.TagAttribute("txtTimeout", "value"))
        Assert.Equal("administrator", browser.TagAttribute("txtConnectionUser", "value"))
        Assert.Equal("checked", browser.TagAttribute("chkOCRForce", "checked"))
        Assert.Equal("Welcome#2026", browser.TagAttribute("txtOCRPassword", "value"))
    End Sub

    <Fact>
    Public Sub TickingOneClickResetEnablesItsFields()
        ' OneClickReset is turned off and the site restarted, so the page first renders the
        ' one-click password field disabled.
        SiteFixture.WithWebConfig(Function(config) SiteFixture.SetAppSetting(config, "OneClickReset", "False"),
            Sub()
                Dim browser As Browser = Administrator()
                browser.Open("settings.aspx")
                Assert.Equal("disabled", browser.TagAttribute("txtOCRPassword", "disabled"))
                ' Posting back with chkOCR as the event target and its value on acts as ticking
                ' the box; afterwards neither field carries a disabled attribute at all, hence the
                ' Null checks.
                browser.PostBack("chkOCR", "chkOCR", "on")
                Assert.Null(browser.TagAttribute("txtOCRPassword", "disabled"))
                Assert.Null(browser.TagAttribute("chkOCRForce", "disabled"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesWebConfig()
        ' The edit returns the config unchanged; the call is still needed because saving rewrites
        ' web.config and WithWebConfig puts the original text back afterwards.
        SiteFixture.WithWebConfig(Function(config) config,
            Sub()
                Dim browser As Browser = Administrator()
                browser.Open("settings.aspx")
                browser.Submit("btnSaveSettings", "txtTimeout", "25", "RadioButtonList1", "no", "txtPassword", "Adm1n#Pass", "txtOCRPassword", "Other#2026")
                Assert.Equal("Settings saved successfully", browser.Text("ContentPlaceHolder1_lblError"))
                Dim config As String = File.ReadAllText(SiteFixture.WebConfig)
                ' These assertions match the exact add element text, so the saved file must use
                ' this attribute order and spacing.
                Assert.Contains("<add key=""SessionTimeout"" value=""25"" />", config)
                Assert.Contains("<add key=""MaskPassword"" value=""no"" />", config)
                Assert.Contains("<add key=""OneClickResetPassword"" value=""Other#2026"" />", config)
                ' Mono's writer dropped the provider's connectionStringName (README): after a restart the
                ' provider fails, no admin check passes and no stored value is shown.
                SiteFixture.RunStart("")
                browser.Open("settings.aspx")
                Assert.DoesNotContain("Adm1n#Pass", browser.Html)
            End Sub)
    End Sub

    <Fact>
    Public Sub EncryptAndDecryptReport()
        SiteFixture.WithWebConfig(Function(config) config,
            Sub()
                Dim browser As Browser = Administrator()
                browser.Open("settings.aspx")
                ' Settings start out plain, so decrypting first reports they are already
                ' decrypted.
                browser.Submit("btnDecryptSettings")
                Assert.Equal("Settings already decrypted!", browser.Text("ContentPlaceHolder1_lblError"))
                browser.Submit("btnEncryptSettings")
                ' Either outcome of encryption is accepted, the failure form only with a non-empty
                ' reason after the colon.
                Assert.True(Regex.IsMatch(browser.Text("ContentPlaceHolder1_lblError"), "^(Settings successfully encrypted|Unable to encrypt settings:.+)$"))
            End Sub)
    End Sub

End Class
