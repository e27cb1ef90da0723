' Shows the application log as a sortable, pageable grid to members of Domain Admins only.
' GetDataTable rebuilds the table from the log file on every bind, so sorting and paging always
' read the file afresh. GetSortDirection keeps the chosen sort in ViewState, where the paging
' handler finds it.
Imports System.IO
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI.WebControls

Public Class secure_ViewLog
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents GridView1 As GridView

    ''' <summary>
    ''' Each log line becomes one row, its comma-separated fields filling the four columns in order.
    ''' For example, "t,u1,Reset,u2" yields four cells, fewer fields leave the remaining cells
    ''' empty, and more than four make the ItemArray assignment throw.
    ''' </summary>
    Private Function GetDataTable() As DataTable

        Dim vdt As New DataTable
        Dim vstrFile As String = HttpContext.Current.Server.MapPath("~\application.log")

        vdt.Columns.Add("Date Time")
        vdt.Columns.Add("User Name")
        vdt.Columns.Add("Action")
        vdt.Columns.Add("Performed on")
        If Not File.Exists(vstrFile) Then
            ' A missing file gives one blank row, as an empty file does below, so the grid always
            ' has at least one row to show.
            vdt.Rows.Add()
            Return vdt
        End If
        Dim myFileReader As New System.IO.StreamReader(vstrFile)
        myFileReader.DiscardBufferedData()
        myFileReader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
        myFileReader.BaseStream.Position = 0

        Dim strArr() As String
        Dim contents As String
        Dim dr As DataRow
        Try
            Do While Not myFileReader.EndOfStream()
                contents = myFileReader.ReadLine()
                strArr = contents.Split(","c)
                dr = vdt.NewRow()
                dr.ItemArray = strArr
                vdt.Rows.Add(dr)
            Loop
        Finally
            myFileReader.Close()
        End Try
        myFileReader.Dispose()

        If vdt.Rows.Count = 0 Then vdt.Rows.Add()
        Return vdt

    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim obAdsi As New BraleTo.ADS.ADSIUtil
            obAdsi.Initialize()

            ' Access depends only on the signed-in user's membership in Domain Admins. With no
            ' signed-in user, GetUser returns Nothing, and the resulting exception ends in the
            ' Catch, which sends the browser to the login page.
            If obAdsi.IsUserInGroup(System.Web.Security.Membership.GetUser().UserName, "Domain Admins") = True Then
                GridView1.DataSource = GetDataTable()
                GridView1.DataBind()
            Else
                Session("DefaultError") = "Access Denied!"
                ' The request ends here, so no sort or paging handler binds the log. The Catch
                ' below lets the ThreadAbortException of the ended request pass.
                Response.Redirect("~/Default.aspx", True)

            End If
        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            FormsAuthentication.RedirectToLoginPage()
        End Try
    End Sub

    Protected Sub GridView1_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles GridView1.Sorting
        Dim dt As DataTable = GetDataTable()
        dt.DefaultView.Sort = e.SortExpression + " " + GetSortDirection(e.SortExpression)
        ' Binding the table itself still goes through its DefaultView, so the sort set above
        ' applies.
        GridView1.DataSource = dt
        GridView1.DataBind()
    End Sub

    Protected Sub GridView1_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles GridView1.PageIndexChanging
        GridView1.PageIndex = e.NewPageIndex
        Dim dt As DataTable = GetDataTable()
        ' The sort chosen last, kept in ViewState, applies to every page.
        If ViewState("SortExpression") IsNot Nothing Then dt.DefaultView.Sort = ViewState("SortExpression") & " " & ViewState("SortDirection")
        GridView1.DataSource = dt
        GridView1.DataBind()
    End Sub

    ''' <summary>
    ''' The same toggle as the search page: repeated clicks on one column alternate ASC and DESC,
    ''' and a new column starts at ASC.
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
End Class
