Partial Public Class ValidateUser
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The first block only reads the membership application name, so a broken provider
    ''' configuration stops here with a settings error before any credentials are checked. The
    ''' second block reports whether the credentials are valid without setting an auth cookie or
    ''' redirecting.
    ''' </summary>
    Protected Sub btnValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnValidate.Click
        Try
            Dim strapp As String = System.Web.Security.Membership.ApplicationName
            lblError.ForeColor = Drawing.Color.Green
        Catch ex As Exception
            Tracing.WriteLog(ex)
            lblError.ForeColor = Drawing.Color.Red
            lblError.Text = "Error: Unable to Load settings"
            Exit Sub
        End Try

        Try
            If System.Web.Security.Membership.ValidateUser(txtUserID.Text, txtPassword.Text) = True Then
                lblError.ForeColor = Drawing.Color.Green
                lblError.Text = "Valid User and Password"
            Else
                lblError.ForeColor = Drawing.Color.Red
                lblError.Text = "Invalid User or Password"
            End If

        Catch ex As Exception
            Tracing.WriteLog(ex)
            lblError.ForeColor = Drawing.Color.Red
            lblError.Text = "Error: " & ex.Message
        End Try

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Form.DefaultButton = btnValidate.UniqueID
        ' Follows the same rule as the login page: "yes" in any case masks the password, and
        ' anything else shows it as plain text.
        If System.Configuration.ConfigurationManager.AppSettings("MaskPassword").Equals("yes", StringComparison.CurrentCultureIgnoreCase) Then
            txtPassword.TextMode = Web.UI.WebControls.TextBoxMode.Password
        Else
            txtPassword.TextMode = Web.UI.WebControls.TextBoxMode.SingleLine
        End If

        txtUserID.Focus()
    End Sub

End Class
