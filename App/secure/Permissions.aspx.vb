' Lets a domain administrator assign directory groups and organizational units to a chosen user or
' group, and stores these assignments as rows in an XML file under App_Data. The row table dt is
' read once, from the XML file and its schema, on the first request. It is kept in ViewState and
' restored from there in Page_Load on every postback, before any event handler uses it. Choosing
' an entity calls LoadUserData, which fills ListBox2 with that entity's saved entries and ListBox1
' with the remaining groups and OUs. The move buttons shift items between the two lists, and
' btnSave replaces the entity's rows with ListBox2's contents and writes the whole table back to
' disk.
Imports System.Web.Security
Imports System.Configuration
Imports System.Collections.Generic
Imports System.Web.UI.WebControls

Partial Class secure_Permissions
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' A new instance is created for every request, and Page_Load calls Initialize before the group
    ''' check and the lookups use it.
    ''' </summary>
    Private obAdsi As New BraleTo.ADS.ADSIUtil
    ''' <summary>
    ''' Holds every saved assignment, one row per entity and permission. The code reads column 0 as
    ''' the entity name and column 1 as the permission text, by position. The table name is the
    ''' element name used when the table is written to XML.
    ''' </summary>
    Private dt As New DataTable("domainpolicy")

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            obAdsi.Initialize()
            ' Only members of Domain Admins get past this check. Everyone else is redirected and the
            ' request ends there, so no event handler of the page runs.
            If obAdsi.IsUserInGroup(System.Web.Security.Membership.GetUser.UserName, "Domain Admins") = True Then
                Dim strGroups() As String
                Dim strOus() As String
                strOus = obAdsi.FindOUs("*")
                Dim strUsers() As String
                ' Index 0 of DropDownList1 means no filter, and any other choice is used as a name
                ' prefix, so choosing A searches with A*.
                If Me.DropDownList1.SelectedIndex > 0 Then
                    strGroups = obAdsi.FindGroups(Me.DropDownList1.Text & "*")
                    strUsers = obAdsi.FindUsers(Me.DropDownList1.Text & "*")
                Else
                    strGroups = obAdsi.FindGroups("*")
                    strUsers = obAdsi.FindUsers("*")
                End If

                ' The entity list, the two permission lists and the grid are built only on the
                ' first request, while postbacks keep the controls from ViewState and only restore
                ' dt.
                If IsPostBack = False Then
                    'Read schema and data
                    LoadDataTable()
                    lstUsers.Items.Clear()
                    For Each strUser As String In strUsers
                        ' The User: and Group: prefixes become part of each item's value, and that
                        ' value is what btnSave stores as EntityName and what LoadUserData looks
                        ' up.
                        lstUsers.Items.Add("User:" & strUser)
                    Next
                    For Each strGroup As String In strGroups
                        lstUsers.Items.Add("Group:" & strGroup)
                    Next
                    If Me.DropDownList2.SelectedIndex > 0 Then
                        LoadUserData(Me.lstUsers.Text, Me.DropDownList2.Text & "*")
                    Else
                        LoadUserData(Me.lstUsers.Text, "*")
                    End If
                    ' Store data table in View State
                    Me.ViewState("mydata") = dt

                    'Bind table to GridView
                    Me.GridView1.DataSource = dt
                    Me.GridView1.DataBind()
                Else
                    'Retrieve data table from View State
                    dt = ViewState("mydata")
                End If
            Else
                Session("DefaultError") = "Access Denied!"
                Response.Redirect("~/Default.aspx", True)
            End If
        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            Response.Write("<FONT size=5><FONT color=red>Error:" & ex.Message & "!</FONT>")
        End Try

    End Sub
    Private Sub LoadDataTable()
        Dim xmlFile As String = Server.MapPath("~/App_Data/domainpolicy.xsd")
        If System.IO.File.Exists(xmlFile) Then
            dt.ReadXmlSchema(xmlFile)
            xmlFile = Server.MapPath("~/App_Data/domainpolicy.xml")
            dt.ReadXml(xmlFile)

            ' An empty placeholder row is added when the file has no rows, and btnSave removes it
            ' again when it is the only row and its first column is empty.
            If dt.Rows.Count = 0 Then
                dt.Rows.Add(New Object() {})
            End If
        Else
            ' Without a schema file the two columns are created here, in the order the rest of the
            ' code indexes them.
            dt.Columns.Add("EntityName")
            dt.Columns.Add("Permission")
            dt.Rows.Add(New Object() {})
        End If
    End Sub
    Private Sub LoadUserData(ByVal strUser As String, Optional ByVal filter As String = "*")
        Dim strGroups() As String
        Dim strOus() As String
        strOus = obAdsi.FindOUs(filter)
        strGroups = obAdsi.FindGroups(filter)
        Me.ListBox2.Items.Clear()
        If dt Is Nothing Then Exit Sub

        If dt.Rows.Count > 0 Then
            Dim lstr() As DataRow
            ' Single quotes are doubled for the DataTable filter expression, so an entity User:a'b
            ' is matched as 'User:a''b'.
            lstr = dt.Select("EntityName='" & Replace(strUser, "'", "''") & "'")
            For Each drow As DataRow In lstr
                ' Column 1 holds the saved entry, which already carries its Group: or OU: prefix
                ' because it was taken from ListBox1's items.
                Me.ListBox2.Items.Add(drow(1))
            Next
        End If

        'Add rest of groups and ous
        Me.ListBox1.Items.Clear()
        For Each strGroup As String In strGroups
            ' Items added as plain strings have a value equal to their text, so this finds an
            ' entry already assigned to the entity and keeps it out of the available list.
            Dim item = Me.ListBox2.Items.FindByValue("Group:" & strGroup)
            If item Is Nothing Then
                Me.ListBox1.Items.Add("Group:" & strGroup)
            End If
        Next
        For Each strOu As String In strOus
            Dim item = Me.ListBox2.Items.FindByValue("OU:" & strOu)
            If item Is Nothing Then
                Me.ListBox1.Items.Add("OU:" & strOu)
            End If
        Next

    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If dt.Rows.Count = 1 AndAlso String.IsNullOrEmpty(dt.Rows(0)(0).ToString) Then
            dt.Rows.RemoveAt(0)
        End If

        'Step 1: remove all rows with matching username
        If dt IsNot Nothing Then
            Dim lstr() As DataRow
            ' Removing all of the entity's rows and then adding one row per ListBox2 item replaces
            ' its assignments; with three saved rows and two listed items, three rows are removed
            ' and two are added back.
            lstr = dt.Select("EntityName='" & Replace(Me.lstUsers.SelectedValue, "'", "''") & "'")
            For Each drow As DataRow In lstr
                dt.Rows.Remove(drow)
            Next
        End If

        'Add rest of rows
        For Each itm As ListItem In Me.ListBox2.Items
            Dim drRow As DataRow = dt.NewRow
            drRow(0) = Me.lstUsers.SelectedValue
            drRow(1) = itm.Text
            dt.Rows.Add(drRow)
        Next

        ' Store data table in View State
        Me.ViewState("mydata") = dt

        Dim xmlFile As String = Server.MapPath("~/App_Data/domainpolicy.xml")

        ' The file writes run under the configured domain account. Undo switches back afterwards,
        ' also when a write fails.
        Dim impersonation As New BraleTo.ADS.Impersonator(ConfigurationManager.AppSettings("DomainAdmin"), obAdsi.GetDomainName, ConfigurationManager.AppSettings("DomainPassword"))
        impersonation.Impersonate()
        Try
            'Save to xml file
            dt.WriteXml(xmlFile)
            xmlFile = Server.MapPath("~/App_Data/domainpolicy.xsd")
            dt.WriteXmlSchema(xmlFile)
        Finally
            impersonation.Undo()
        End Try
        'Bind table to GridView
        Me.GridView1.DataSource = dt
        Me.GridView1.DataBind()
    End Sub

    Protected Sub btnSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Try
            Dim itm As ListItem
            itm = Me.ListBox1.SelectedItem
            ' The selection is cleared before the move so the target list, which may already have
            ' a selected item, does not end up with two. With nothing selected, itm is Nothing,
            ' the call throws, and the empty Catch makes the click do nothing.
            itm.Selected = False
            Me.ListBox2.Items.Add(itm)
            Me.ListBox1.Items.Remove(itm)
        Catch
        End Try
    End Sub

    Protected Sub lstUsers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.SelectedIndexChanged
        If Me.DropDownList2.SelectedIndex > 0 Then
            LoadUserData(Me.lstUsers.Text, Me.DropDownList2.Text & "*")
        Else
            LoadUserData(Me.lstUsers.Text, "*")
        End If
    End Sub

    ''' <summary>
    ''' Repeats the reload done on SelectedIndexChanged, and running it again for the same selection
    ''' gives the same two lists.
    ''' </summary>
    Protected Sub lstUsers_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.TextChanged
        If Me.DropDownList2.SelectedIndex > 0 Then
            LoadUserData(Me.lstUsers.Text, Me.DropDownList2.Text & "*")
        Else
            LoadUserData(Me.lstUsers.Text, "*")
        End If
    End Sub

    Protected Sub btnSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        Try
            ' Items are taken from the end so each removal leaves the remaining indexes valid, and
            ' the moved items therefore land in reverse order: A, B, C arrive as C, B, A.
            While (Me.ListBox1.Items.Count > 0)
                Me.ListBox1.Items(Me.ListBox1.Items.Count - 1).Selected = False
                Me.ListBox2.Items.Add(Me.ListBox1.Items(Me.ListBox1.Items.Count - 1))
                Me.ListBox1.Items.Remove(Me.ListBox1.Items(Me.ListBox1.Items.Count - 1))
            End While
        Catch
        End Try
    End Sub

    Protected Sub btnRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        Try
            Dim itm As ListItem
            itm = Me.ListBox2.SelectedItem
            ' Mirror of btnSelect_Click, moving the selected assigned entry back to the available
            ' list.
            itm.Selected = False
            Me.ListBox1.Items.Add(itm)
            Me.ListBox2.Items.Remove(itm)
        Catch
        End Try
    End Sub

    Protected Sub btnRemoveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveAll.Click
        Try
            ' Same reverse-order move as btnSelectAll_Click, in the other direction.
            While (Me.ListBox2.Items.Count > 0)
                Me.ListBox2.Items(Me.ListBox2.Items.Count - 1).Selected = False
                Me.ListBox1.Items.Add(Me.ListBox2.Items(Me.ListBox2.Items.Count - 1))
                Me.ListBox2.Items.Remove(Me.ListBox2.Items(Me.ListBox2.Items.Count - 1))
            End While
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Narrows the available groups and OUs by name prefix for the entity already chosen, while its
    ''' saved entries are listed again unchanged.
    ''' </summary>
    Protected Sub DropDownList2_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList2.SelectedIndexChanged
        If Me.DropDownList2.SelectedIndex > 0 Then
            LoadUserData(Me.lstUsers.Text, Me.DropDownList2.Text & "*")
        Else
            LoadUserData(Me.lstUsers.Text, "*")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only the entity list, so the permission lists keep showing the previously chosen
    ''' entity until another one is selected.
    ''' </summary>
    Protected Sub DropDownList1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropDownList1.SelectedIndexChanged
        Dim strGroups() As String
        Dim strOus() As String
        strOus = obAdsi.FindOUs("*")
        Dim strUsers() As String
        If Me.DropDownList1.SelectedIndex > 0 Then
            strGroups = obAdsi.FindGroups(Me.DropDownList1.Text & "*")
            strUsers = obAdsi.FindUsers(Me.DropDownList1.Text & "*")
        Else
            strGroups = obAdsi.FindGroups("*")
            strUsers = obAdsi.FindUsers("*")
        End If

        Me.lstUsers.Items.Clear()
        For Each strUser As String In strUsers
            Me.lstUsers.Items.Add("User:" & strUser)
        Next
        For Each strGroup As String In strGroups
            Me.lstUsers.Items.Add("Group:" & strGroup)
        Next
    End Sub

    Protected Sub GridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView1.Sorting
        ' The sort is set on the table's default view, which the grid binds to, and
        ' GetSortDirection turns repeated clicks on one column into a toggle.
        dt.DefaultView.Sort = e.SortExpression & " " & Me.GetSortDirection(e.SortExpression)
        Me.GridView1.DataSource = dt
        Me.GridView1.DataBind()
    End Sub

    Protected Sub GridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GridView1.PageIndexChanging
        ' The new page index must be set before binding so the grid renders that page from the
        ' restored dt.
        Me.GridView1.PageIndex = e.NewPageIndex
        Me.GridView1.DataSource = dt
        Me.GridView1.DataBind()
    End Sub
    ''' <summary>
    ''' Toggles only between ASC and DESC for the same column. A first click on Permission gives
    ''' ASC, a second gives DESC and a third gives ASC again, and switching to another column starts
    ''' at ASC.
    ''' </summary>
    Private Function GetSortDirection(ByVal column As String) As String
        ' By default, set the sort direction to ascending.
        Dim sortDirection As String = "ASC"

        ' Retrieve the last column that was sorted.
        Dim sortExpression As String = TryCast(ViewState("SortExpression"), String)

        If sortExpression IsNot Nothing Then
            ' Check if the same column is being sorted.
            ' Otherwise, the default value can be returned.
            If sortExpression = column Then
                Dim lastDirection As String = TryCast(ViewState("SortDirection"), String)
                If (lastDirection IsNot Nothing) AndAlso (lastDirection = "ASC") Then
                    sortDirection = "DESC"
                End If
            End If
        End If

        ' Save new values in ViewState.
        ViewState("SortDirection") = sortDirection
        ViewState("SortExpression") = column

        Return sortDirection
    End Function
End Class
