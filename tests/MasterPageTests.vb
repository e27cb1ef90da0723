<Collection("Site")>
Public Class MasterPageTests

    <Fact>
    Public Sub LoginPageShowsVersionGuestAndEvaluation()
        Dim browser As New Browser()
        browser.Open("login.aspx")
        Assert.Equal("1.5", browser.Text("lblVersion"))
        Assert.Equal("Guest", browser.Text("lblUser"))
        Assert.StartsWith("Evaluation version(Days left", browser.Text("lblDemo"))
    End Sub

End Class
