''' <summary>
''' Checks validateuser.aspx without signing in: a correct user and password pair is reported valid,
''' and the same user with one character of the password changed is reported invalid.
''' </summary>
Public Class ValidateUserTests
    Inherits SiteTest

    <Fact>
    Public Sub ChecksCredentials()
        Dim browser As New Browser()
        browser.Open("validateuser.aspx")
        browser.Submit("btnValidate", "txtUserID", "alice", "txtPassword", "Start#123")
        Assert.Equal("Valid User and Password", browser.Text("ContentPlaceHolder1_lblError"))
        browser.Submit("btnValidate", "txtUserID", "alice", "txtPassword", "Start#124")
        Assert.Equal("Invalid User or Password", browser.Text("ContentPlaceHolder1_lblError"))
    End Sub

End Class
