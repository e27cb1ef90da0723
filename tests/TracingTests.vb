Imports System.IO

Public Class TracingTests
    Inherits SiteTest

    <Fact>
    Public Sub DirectoryFailureIsTraced()
        Dim folder As String = Path.Combine(SiteFixture.RunFolder, "trace")
        Directory.CreateDirectory(folder)
        ' Tracing names the file Tracing Path & "\trace.txt", a Windows path: on Linux one name beside the folder.
        Dim traceFile As String = folder & "\trace.txt"
        File.Delete(traceFile)
        ' The trace path points at the folder and a wrong domain password is set, so the site's
        ' directory login fails while tracing is on.
        SiteFixture.WithWebConfig(Function(config) SiteFixture.SetAppSetting(SiteFixture.SetAppSetting(config, "Tracing Path", folder), "DomainPassword", "Wrong#Pass"),
            Sub()
                Dim browser As Browser = Administrator()
                ' Sign-in still lands on Default.aspx, but with ImageButton4 rendered disabled.
                Assert.EndsWith("/Default.aspx", browser.Url.AbsolutePath)
                Assert.Equal("aspNetDisabled", browser.TagAttribute("ImageButton4", "class"))
            End Sub)
        ' The file is read after the config is restored; the failure message written while tracing
        ' was on must be in it.
        Assert.Contains("Logon failure: unknown user name or bad password.", File.ReadAllText(traceFile))
    End Sub

End Class
