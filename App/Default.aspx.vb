Imports System.Web.UI

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each of these click handlers clears the session message that Page_Load shows, so an old
    ''' error is not shown again on return, then redirects with False so the current request
    ''' finishes instead of being aborted.
    ''' </summary>
    Protected Sub ImageButton1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
        Session("DefaultError") = ""
        Response.Redirect("login.aspx", False)

    End Sub

    Protected Sub ImageButton4_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton4.Click
        Session("DefaultError") = ""
        Response.Redirect("settings.aspx", False)

    End Sub
    Protected Sub ImageButton3_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton3.Click
        Session("DefaultError") = ""
        Response.Redirect("validateuser.aspx", False)

    End Sub
    Protected Sub ImageButton2_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton2.Click
        Session("DefaultError") = ""
        Response.Redirect("ChangePassword.aspx", False)

    End Sub
    Protected Sub ImageButton6_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton6.Click
        Session("DefaultError") = ""
        Response.Redirect("secure/SearchUsers.aspx", False)

    End Sub

    Protected Sub ImageButton7_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton7.Click
        Session("DefaultError") = ""
        Response.Redirect("secure/Permissions.aspx", False)

    End Sub
    Protected Sub ImageButton5_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton5.Click
        Session("DefaultError") = ""
        Response.Redirect("secure/ViewLog.aspx", False)

    End Sub

    ''' <summary>
    ''' Builds the appSettings key from a button's CommandName, adding "Disabled" when the button is
    ''' off; for example CommandName "Settings" on a disabled button reads key "SettingsDisabled",
    ''' and a missing key gives Nothing.
    ''' </summary>
    Protected Function GetImageURL(ByVal Command As String, ByVal Enabled As Boolean) As String
        Dim Key As String = Command
        If Not Enabled Then Key &= "Disabled"
        Return System.Configuration.ConfigurationManager.AppSettings(Key)
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing session entry converts to Nothing and falls into the empty branch, clearing
        ' the label.
        Dim strerror As String = CStr(Session("DefaultError"))
        If Not String.IsNullOrEmpty(strerror) Then
            lblError.Text = strerror
        Else
            lblError.Text = ""
        End If
        Dim adsii As New BraleTo.ADS.ADSIUtil()
        adsii.Initialize()
        Dim IsAdministrator As Boolean
        Dim CanResetAccounts As Boolean
        ' An empty user name grants both rights; otherwise reset rights come from the domain
        ' policy file and administrator rights from membership in the "Domain Admins" group.
        Try
            If System.Web.Security.Membership.GetUser.UserName = "" Then
                'Administrator view everything
                IsAdministrator = True
                'Set as no default permission is set within the XML file as default access
                CanResetAccounts = True
            Else
                CanResetAccounts = CheckPermission(System.Web.Security.Membership.GetUser.UserName)
                IsAdministrator = adsii.IsUserInGroup(System.Web.Security.Membership.GetUser.UserName, "Domain Admins")
            End If
        Catch ex As Exception
            Tracing.WriteLog(ex)
            'No member or no directory answer: no administrator or reset rights
            IsAdministrator = False
            CanResetAccounts = False
        End Try
        ' Changing a password and validating credentials stay open to everyone; settings, log and
        ' permissions need administrator rights, and user search needs reset rights.
        ImageButton2.Enabled = True
        ImageButton3.Enabled = True
        ImageButton4.Enabled = IsAdministrator
        ImageButton5.Enabled = IsAdministrator
        ImageButton6.Enabled = CanResetAccounts
        ImageButton7.Enabled = IsAdministrator
    End Sub

    ''' <summary>
    ''' Grants reset rights when any policy row names the user or one of the user's groups,
    ''' returning on the first match. EntityName holds a prefix and a name split at the colon, with
    ''' the prefix matched ignoring case: "Group:Helpdesk" asks the directory about group
    ''' membership, and "user:operator1" compares the user name ignoring case. Rows with another
    ''' prefix are skipped, and a missing schema file or an empty table yields False.
    ''' </summary>
    Private Function CheckPermission(ByVal struser As String) As Boolean
        Dim adsi As New BraleTo.ADS.ADSIUtil()
        Dim tdomainpolicy As New DataTable("domainpolicy")
        Dim strpath As String = Server.MapPath("~/App_Data/domainpolicy.xsd")
        If System.IO.File.Exists(strpath) = True Then
            ' The schema is loaded first so the XML rows map into its columns, including
            ' EntityName.
            tdomainpolicy.ReadXmlSchema(strpath)
            strpath = Server.MapPath("~/App_Data/domainpolicy.xml")
            tdomainpolicy.ReadXml(strpath)
            If tdomainpolicy.Rows.Count > 0 Then
                Dim r As DataRow
                For Each r In tdomainpolicy.Rows
                    Dim strdata() As String = (r("EntityName").ToString.Split(":"c))
                    Select Case strdata(0).ToLower
                        Case "group"
                            If adsi.IsUserInGroup(struser, strdata(1)) = True Then Return True
                        Case "user"
                            If strdata(1).ToLower = struser.ToLower Then Return True
                    End Select
                Next
            Else
                Return False
            End If
        Else
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' PreRender runs after Page_Load and any click handler, so each image reflects the button's
    ''' final Enabled state; ImageButton1 is not wired here and keeps its existing ImageUrl.
    ''' </summary>
    Protected Sub ImageButton_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImageButton7.PreRender, ImageButton6.PreRender, ImageButton5.PreRender, ImageButton3.PreRender, ImageButton2.PreRender, ImageButton4.PreRender
        Dim btn As WebControls.ImageButton = DirectCast(sender, WebControls.ImageButton)
        If btn IsNot Nothing Then btn.ImageUrl = GetImageURL(btn.CommandName, btn.Enabled)
    End Sub

End Class
