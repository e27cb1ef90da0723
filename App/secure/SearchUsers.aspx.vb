' Searches directory user accounts and lets an operator act on those a policy allows. A search
' fills a DataTable through obAdsi, binds it to GridView1 and caches it in ViewState under
' "mydata". Page_Load restores that table on each postback, so sorting and paging rebind without a
' new query. After every bind, disablerows enables only the rows whose account CheckPermission
' allows for the signed-in operator. Row commands either hand the chosen account to reset.aspx
' through Session or enable, unlock and reset it in place, then rerun the search to refresh the
' grid.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class secure_SearchUsers
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents txtUserName As TextBox
    Protected WithEvents txtFirstName As TextBox
    Protected WithEvents txtLastName As TextBox
    Protected WithEvents Label2 As Label
    Protected WithEvents txtLimit As TextBox
    Protected WithEvents lblError As Label
    Protected WithEvents btnSearch As Button
    Protected WithEvents Label1 As Label
    Protected WithEvents lblRowCount As Label
    Protected WithEvents lblOCRError As Label
    Protected WithEvents GridView1 As GridView

    ''' <summary>
    ''' Milliseconds until one minute before the session expires, set in Page_Init; it stays 0 when
    ''' Page_Init does not reach that assignment.
    ''' </summary>
    Protected mintTimeout As Integer
    Protected mstrLoginURL As String
    Dim dt As New DataTable
    ''' <summary>
    ''' Initialized in Page_Load, which runs before the postback event handlers; the search, both
    ''' row commands and every permission check of the request share it.
    ''' </summary>
    Dim obAdsi As New BraleTo.ADS.ADSIUtil

    ''' <summary>
    ''' Clears the selected-user state on each request. With SessionTimeout set to 20, Timeout
    ''' becomes 20 and mintTimeout is (20 - 1) * 60000 = 1,140,000 ms. Any exception, such as one
    ''' from a missing or non-numeric setting, is swallowed and leaves both fields unset.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        Session("IsLocked") = False
        Session("SelectedUser") = ""

        Try
            If System.Web.Security.Membership.GetUser().UserName <> "" Then
                Session.Timeout = CInt(System.Configuration.ConfigurationManager.AppSettings("SessionTimeout"))
                Dim intWarningTime As Integer = 1 'in minutes
                mintTimeout = ((Session.Timeout - intWarningTime) * 60000)
                mstrLoginURL = Me.ResolveUrl("~/endsession.aspx")
            End If
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Pressing Enter in any text box submits through the search button.
        Form.DefaultButton = btnSearch.UniqueID
        obAdsi.Initialize()

        ' On postback dt comes back from the table the last search stored, so the sort and paging
        ' handlers need no new directory query.
        If IsPostBack Then
            dt = CType(ViewState("mydata"), DataTable)
        Else

            ' The first visit binds an empty typed user table and keeps the grid disabled until a
            ' search returns rows.
            dt = New dsUser.UsersDataTable

            GridView1.DataSource = dt.DefaultView
            GridView1.DataBind()
            GridView1.Enabled = False

            txtUserName.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Both commands find their row from the clicked button, whose parent's parent must be the
    ''' GridViewRow. They record its enable, lock and name state in Session, then check permission
    ''' again on the server before acting.
    ''' </summary>
    Protected Sub GridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView1.RowCommand
        Dim strAction As String = e.CommandName

        Select Case strAction
            Case "ResetForm"
                Dim objGridViewRow As GridViewRow
                Dim chkEnable, chkLock As CheckBox
                Dim lblUserName As Label
                objGridViewRow = CType(CType(e.CommandSource, Button).Parent.Parent, GridViewRow)
                chkEnable = TryCast(objGridViewRow.FindControl("chkEnable"), CheckBox)
                chkLock = TryCast(objGridViewRow.FindControl("chkLock"), CheckBox)
                lblUserName = TryCast(objGridViewRow.FindControl("lblUserName"), Label)
                Try
                    Session("IsEnabled") = chkEnable.Checked
                    Session("IsLocked") = chkLock.Checked
                    Session("SelectedUser") = lblUserName.Text

                    Dim oGroups As System.Collections.Specialized.StringCollection = obAdsi.GetUserGroupMembership(System.Web.Security.Membership.GetUser().UserName)

                    If CheckPermission(oGroups, System.Web.Security.Membership.GetUser().UserName, lblUserName.Text) = True Then
                        lblError.Text = ""
                        ' Passing False lets the handler finish, so the search below still runs;
                        ' the Session values set above are left for that page.
                        Response.Redirect("reset.aspx", False)
                    Else
                        lblError.Text = "Access Denied"
                    End If

                Catch ex As Exception
                    Tracing.WriteLog(ex)
                    lblError.Text = ex.Message
                End Try
                ' Reruns the search to refresh the grid; because the sender is Me and not
                ' btnSearch, the message set above is not cleared.
                btnSearch_Click(Me, New EventArgs)

            Case "OCReset"
                ' called when clicking Unlock & Reset
                Dim objGridViewRow As GridViewRow
                Dim chkEnable, chkLock As CheckBox
                Dim lblUserName As Label
                objGridViewRow = CType(CType(e.CommandSource, Button).Parent.Parent, GridViewRow)
                chkEnable = TryCast(objGridViewRow.FindControl("chkEnable"), CheckBox)
                chkLock = TryCast(objGridViewRow.FindControl("chkLock"), CheckBox)
                lblUserName = TryCast(objGridViewRow.FindControl("lblUserName"), Label)
                Try
                    Session("IsEnabled") = chkEnable.Checked
                    Session("IsLocked") = chkLock.Checked
                    Session("SelectedUser") = lblUserName.Text

                    Dim oGroups As System.Collections.Specialized.StringCollection = obAdsi.GetUserGroupMembership(System.Web.Security.Membership.GetUser().UserName)

                    If CheckPermission(oGroups, System.Web.Security.Membership.GetUser().UserName, lblUserName.Text) = True Then
                        lblError.Text = ""
                        Dim sMessage As String = ""

                        ' A disabled account is enabled and a locked one unlocked before the
                        ' password reset, each based on the state recorded from the row's check
                        ' boxes.
                        If Not Session("IsEnabled") Then
                            obAdsi.EnableAccount(System.Web.Security.Membership.GetUser().UserName, lblUserName.Text, sMessage)
                        End If
                        If Session("IsLocked") Then
                            obAdsi.UnlockAccount(System.Web.Security.Membership.GetUser().UserName, lblUserName.Text, sMessage)
                        End If
                        ' The new password comes from the OneClickResetPassword setting. Any text
                        ' left in sMessage after these calls is shown as the error; an empty
                        ' sMessage is reported as success in green.
                        obAdsi.ResetPassword(System.Web.Security.Membership.GetUser().UserName, lblUserName.Text, System.Configuration.ConfigurationManager.AppSettings("OneClickResetPassword"), sMessage, GetOneClickResetForceValue())

                        If sMessage.Length > 0 Then
                            lblOCRError.Text = sMessage
                        Else
                            lblOCRError.Text = "Reset Successful for " & lblUserName.Text
                            lblOCRError.ForeColor = Drawing.Color.Green
                        End If
                    Else
                        lblError.Text = "Access Denied"
                        lblError.Visible = True
                    End If
                Catch ex As Exception
                    Try
                        ' Exceptions are appended to App_Data/log.txt. If that write fails, the
                        ' exception is shown on the page instead.
                        My.Computer.FileSystem.WriteAllText(MapPath("~/App_Data/") & "log.txt", ex.ToString, True)
                    Catch
                        lblError.Text = "Error writing log:<br/>" & ex.ToString
                        lblError.Visible = True
                    End Try
                End Try
                ' Refreshes the grid after the attempt, whatever its outcome, and keeps any
                ' message set above.
                btnSearch_Click(Me, New EventArgs)

        End Select

    End Sub

    ''' <summary>
    ''' Boolean.Parse accepts only "True" or "False", in any letter case, and throws for a missing
    ''' or other value; a false setting gives -1.
    ''' </summary>
    Private Function GetOneClickResetForceValue() As Integer
        'if forced read from web.config, use 0 (User must change password at next logon)
        If Boolean.Parse(System.Configuration.ConfigurationManager.AppSettings("OneClickResetForce")) = True Then
            Return 0
        Else
            Return -1
        End If
    End Function

    Protected Sub GridView1_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles GridView1.Sorting
        ' GetSortDirection must run here because it also records this column and direction for
        ' paging and later searches; disablerows follows the bind so the new row order gets its
        ' permissions.
        dt.DefaultView.Sort = e.SortExpression + " " + GetSortDirection(e.SortExpression)
        GridView1.DataSource = dt.DefaultView
        GridView1.DataBind()
        disablerows()

    End Sub

    ''' <summary>
    ''' Toggles per column. A first click on one column gives ASC, a second DESC and a third ASC
    ''' again, while clicking another column restarts at ASC. The state lives in this page's
    ''' ViewState.
    ''' </summary>
    Private Function GetSortDirection(ByVal column As String) As String
        ' By default, set the sort direction to ascending.
        Dim sortDirection = "ASC"

        ' Retrieve the last column that was sorted.
        Dim sortExpression = TryCast(ViewState("SortExpression"), String)

        If sortExpression IsNot Nothing Then
            ' Check if the same column is being sorted.
            ' Otherwise, the default value can be returned.
            If sortExpression = column Then
                Dim lastDirection = TryCast(ViewState("SortDirection"), String)
                If (lastDirection IsNot Nothing) AndAlso (lastDirection = "ASC") Then
                    sortDirection = "DESC"
                End If
            End If
        End If
        ViewState("SortDirection") = sortDirection
        ViewState("SortExpression") = column
        Return sortDirection
    End Function

    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim strErr As String = ""
        dt = New System.Data.DataTable
        ' Only a direct click clears the old message; reruns from row commands keep it.
        If sender Is btnSearch Then lblError.Text = ""
        ' An empty or non-numeric limit is refused with a message, and no search is made.
        Dim intLimit As Integer
        If Not Int32.TryParse(txtLimit.Text, intLimit) Then
            lblError.Text = "Limit must be a whole number."
            Exit Sub
        End If
        ' strErr collects any error text from the directory query, and the parsed limit is passed
        ' on as entered, zero or negative included.
        dt = obAdsi.GetUsersList(txtUserName.Text, txtFirstName.Text, txtLastName.Text, strErr, intLimit)
        If strErr.Length > 0 Then
            lblError.Text = strErr
        ElseIf sender Is btnSearch Then
            lblError.Text = ""
        End If
        ' With no rows the grid stays disabled; otherwise the count reads, for example, "12
        ' Records found.".
        If dt.Rows.Count = 0 Then
            GridView1.Enabled = False
            lblRowCount.Text = "0 Records found!"
        Else
            lblRowCount.Text = dt.Rows.Count.ToString() + " Records found."

            GridView1.Enabled = True
        End If
        ' The sort chosen last stays in force for new results, as it does for paging.
        If ViewState("SortExpression") IsNot Nothing Then dt.DefaultView.Sort = ViewState("SortExpression") & " " & ViewState("SortDirection")
        GridView1.DataSource = dt.DefaultView
        GridView1.DataBind()
        ' The whole result table is cached in ViewState, so later sorting and paging postbacks can
        ' rebind it.
        ViewState("mydata") = dt
        ' Must follow DataBind, since GridView1.Rows holds the new rows only after binding.
        disablerows()
    End Sub

    ''' <summary>
    ''' Disables every row, then re-enables each whose account the operator may manage. The
    ''' operator's groups are fetched once here, but CheckPermission re-reads the policy files for
    ''' each row.
    ''' </summary>
    Private Sub disablerows()
        Dim objGridViewRow As GridViewRow
        Dim lblUserName As Label
        Dim oGroups As System.Collections.Specialized.StringCollection = obAdsi.GetUserGroupMembership(System.Web.Security.Membership.GetUser().UserName)

        For Each objGridViewRow In GridView1.Rows
            lblUserName = TryCast(objGridViewRow.FindControl("lblUserName"), Label)
            objGridViewRow.Enabled = False
            If CheckPermission(oGroups, System.Web.Security.Membership.GetUser().UserName, lblUserName.Text) = True Then
                objGridViewRow.Enabled = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' struser is the operator and strTargetUser the target account. A rule row in domainpolicy.xml
    ''' names an operator entity ("User:x" or "Group:x") and, in its second column, a scope
    ''' ("Group:y" or "OU:y"). The result is True as soon as the target is in any scope granted to
    ''' the operator. No schema file or no rows gives False, and any other scope prefix is ignored.
    ''' </summary>
    Private Function CheckPermission(ByVal groupCol As System.Collections.Specialized.StringCollection, ByVal struser As String, ByVal strTargetUser As String) As Boolean

        ' The schema gives the table its columns, so Select can filter on EntityName, and column
        ' index 1 holds the scope.
        Dim vdt As New System.Data.DataTable("domainpolicy")
        Dim vstrFile As String = Server.MapPath("~/App_Data/domainpolicy.xsd")

        If System.IO.File.Exists(vstrFile) Then
            vdt.ReadXmlSchema(vstrFile)
            vstrFile = Server.MapPath("~/App_Data/domainpolicy.xml")
            vdt.ReadXml(vstrFile)

            If vdt.Rows.Count > 0 Then
                Dim drs() As System.Data.DataRow
                ' Doubling each quote keeps a name such as ab'c inside the filter literal, giving
                ' EntityName='User:ab''c'.
                drs = vdt.Select("EntityName='User:" + Replace(struser, "'", "''") + "'")
                For Each dr1 As System.Data.DataRow In drs
                    ' IndexOf(...) = 0 means the scope starts with that prefix; Replace then
                    ' removes it, so "Group:Helpdesk" tests membership in "Helpdesk".
                    If dr1(1).ToString().IndexOf("Group:") = 0 Then
                        If obAdsi.IsUserInGroup(strTargetUser, dr1(1).ToString().Replace("Group:", "")) = True Then
                            Return True
                        End If
                    ElseIf dr1(1).ToString().IndexOf("OU:") = 0 Then
                        If obAdsi.IsUserInOU(strTargetUser, dr1(1).ToString().Replace("OU:", "")) = True Then
                            Return True
                        End If
                    End If
                Next
                ' Rules for the operator's groups are tried only after the direct user rules; an
                ' operator in Support matches rows whose EntityName is 'Group:Support'.
                For Each sGroup As String In groupCol
                    drs = vdt.Select("EntityName='Group:" + Replace(sGroup, "'", "''") + "'")
                    For Each dr1 As System.Data.DataRow In drs
                        If dr1(1).ToString().IndexOf("Group:") = 0 Then
                            If obAdsi.IsUserInGroup(strTargetUser, dr1(1).ToString().Replace("Group:", "")) = True Then
                                Return True
                            End If
                        ElseIf dr1(1).ToString().IndexOf("OU:") = 0 Then
                            If obAdsi.IsUserInOU(strTargetUser, dr1(1).ToString().Replace("OU:", "")) = True Then
                                Return True
                            End If
                        End If
                    Next

                Next
                Return False
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    Protected Sub GridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GridView1.PageIndexChanging
        GridView1.PageIndex = e.NewPageIndex
        ' dt holds the cached results from ViewState, so paging does not repeat the search. View
        ' state keeps no sort, so the one chosen last is applied again.
        If ViewState("SortExpression") IsNot Nothing Then dt.DefaultView.Sort = ViewState("SortExpression") & " " & ViewState("SortDirection")
        GridView1.DataSource = dt.DefaultView
        GridView1.DataBind()
        ' Applies permissions to the rows of the newly shown page.
        disablerows()
    End Sub

    ''' <summary>
    ''' Parses the OneClickReset setting; like GetOneClickResetForceValue, it throws when the
    ''' setting is missing or not a boolean.
    ''' </summary>
    Protected Function OCREnabled() As Boolean
        Return Boolean.Parse(System.Configuration.ConfigurationManager.AppSettings("OneClickReset"))
    End Function

    Protected Sub GridView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.SelectedIndexChanged

    End Sub
End Class
