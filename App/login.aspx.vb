Imports System.Web.Security

Partial Public Class Login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' With valid credentials and a ReturnUrl present, RedirectFromLoginPage sets the forms cookie
    ''' and sends the user back to that URL; without one, the cookie is set here and the user goes
    ''' to Default.aspx.
    ''' </summary>
    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim username As String = txtUserID.Text

        Try
            Dim strapp As String = System.Web.Security.Membership.ApplicationName

            If System.Web.Security.Membership.ValidateUser(username, txtPassword.Text) = True Then
                lblError.Text = ""
                If Request.QueryString("ReturnUrl") <> Nothing Then
                    FormsAuthentication.RedirectFromLoginPage(txtUserID.Text, False)
                Else
                    FormsAuthentication.SetAuthCookie(txtUserID.Text, False)
                    Response.Redirect("Default.aspx", False)
                End If
            Else
                lblError.Text = "Invalid UserID and Password"
            End If

        Catch ex As Exception
            ' Any exception, such as an unreadable membership configuration, is logged, shown with
            ' a link to the settings page, and appended to App_Data/log.txt; a failure writing
            ' that file is ignored.
            Tracing.WriteLog(ex)
            lblError.Text = "Error: Unable to Load settings, click<a href=settings.aspx> here </a> to configure settings."
            Try
                My.Computer.FileSystem.WriteAllText(MapPath("~/App_Data/") & "log.txt", ex.ToString, True)
                Exit Sub
            Catch exin As Exception

            End Try
        End Try


    End Sub

    ''' <summary>
    ''' A user who is already signed in never sees the form: they go to ReturnUrl when IsLocalUrl
    ''' accepts it, otherwise to Default.aspx, and a failing GetUser counts as not signed in.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Form.DefaultButton = btnLogin.UniqueID
        Dim ValidUser As String = ""
        Try
            ValidUser = System.Web.Security.Membership.GetUser.UserName
        Catch ex As Exception
        End Try

        If ValidUser <> "" Then
            lblError.Text = ""
            If Request.QueryString("ReturnUrl") <> Nothing AndAlso IsLocalUrl(Request.QueryString("ReturnUrl")) Then
                Response.Redirect(Request.QueryString("ReturnUrl"), False)
            Else
                Response.Redirect("Default.aspx", False)
            End If
        Else
            If Request.QueryString("ReturnUrl") <> Nothing Then
                lblError.Text = "Please log in to access secure page."
            End If
        End If

        ' "yes" in any case masks the password box; any other value shows the password as plain
        ' text.
        If System.Configuration.ConfigurationManager.AppSettings("MaskPassword").Equals("yes", StringComparison.CurrentCultureIgnoreCase) Then
            txtPassword.TextMode = Web.UI.WebControls.TextBoxMode.Password
        Else
            txtPassword.TextMode = Web.UI.WebControls.TextBoxMode.SingleLine
        End If

        txtUserID.Focus()
    End Sub

    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        If url.StartsWith("~/") Then Return True
        If url.StartsWith("/") Then
            Return Not (url.Length > 1 AndAlso (url(1) = "/"c OrElse url(1) = "\"c))
        End If
        Return False
    End Function

End Class
