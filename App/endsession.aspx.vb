' Ends the user's visit: signs out of forms authentication when signed in, discards the whole
' session, then sends the browser to the login page with the user search page as its return URL.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls

Public Class endsession
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If User.Identity.IsAuthenticated Then
            FormsAuthentication.SignOut()
        End If
        Session.Abandon()
        Response.Redirect("~/login.aspx?Returnurl=secure/SearchUsers.aspx", False)
    End Sub

End Class
