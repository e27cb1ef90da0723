' Lets a signed-in operator act on one directory account, named by Session("SelectedUser"): reset
' its password, unlock it or enable it. Page_Load runs on every request before any button handler,
' so it reloads the account state from session into fields the handlers then use. It also sets
' each panel's state and shows the password rules from the user's PSO or, failing that, the domain
' policy. A found PSO is kept in Session("Policy") so btnRandom_Click can size generated passwords
' to it. Each change goes through ADSIUtil, and its result is reported in lblStatus.
Imports System.Drawing
Imports System.Configuration
Imports BraleTo.ADS
Imports System.DirectoryServices
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security

Partial Class secure_Reset
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page fields are rebuilt on every request, so the session-backed values below are refilled in
    ''' Page_Load each time rather than kept between postbacks.
    ''' </summary>
    Private obAdsi As New ADSIUtil()
    Private Userlocked As Boolean = False
    Private UserEnabled As Boolean = True
    Private SelectedUser As String = ""
    Protected mintTimeout As Integer
    Protected mstrLoginURL As String

    '==========================================================================
    Protected Sub btnResetPW_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetPW.Click
        Dim intpw As Integer = 0
        ' The comparison is case-sensitive, so "Abc" and "abc" count as a mismatch and nothing is
        ' sent to the directory.
        intpw = String.Compare(txtNewPassword.Text, txtcnfPassword.Text, False)  'check Password and confirm password is same
        If intpw <> 0 Then
            lblStatus.ForeColor = Color.Red
            lblStatus.Text = "Password Confirmation does not match!"
        Else
            lblStatus.Text = ""
            ' The reset form is hidden before the attempt, so it closes whether the reset succeeds
            ' or fails, and btnChangePW must be clicked again to retry.
            PanelReset.Visible = False
            Dim intExp As Integer   'check box no to select any
            Dim strError As String = ""
            ' The value stays -1 when chk1 is unchecked and becomes 0 when it is checked, then
            ' goes to ResetPassword as its last argument.
            intExp = -1
            If chk1.Checked Then intExp = 0 'expire password if check box is selected
            ' The signed-in operator's name goes first and the target account second; strError is
            ' shown in the failure message when the call returns False.
            If obAdsi.ResetPassword(Membership.GetUser().UserName, SelectedUser, txtNewPassword.Text, strError, intExp) Then ' using ADSI classs function to check password and change
                lblStatus.ForeColor = Color.Green
                lblStatus.Text = "Password Reset Successfull!"
            Else
                lblStatus.ForeColor = Color.Red
                lblStatus.Text = "Password Reset Unsuccessfull! " & "(" & strError & ")"
            End If
        End If
    End Sub
    '==========================================================================
    Protected Sub btnRandom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRandom.Click
        Dim intUpper As Integer
        Dim intLower As Integer
        If Not Session("Policy") Is Nothing Then
            Dim policy As PasswordSecurityPolicy = Session("Policy")
            ' VB's "/" gives a Double, and assigning it to Integer rounds to even: a minimum
            ' length of 7 gives 3.5, so 4 upper and 4 lower letters plus one digit make 9
            ' characters, while 5 gives 2.5, so 2, 2 and 1 make exactly 5.
            intUpper = policy.MinimumPasswordLength / 2
            intLower = policy.MinimumPasswordLength / 2
        Else

            ' With no PSO in session, Page_Load found none for this user, so the domain-wide
            ' minimum length sets the size.
            Dim policy As New DomainAccountPolicy()
            intUpper = policy.MinPasswordLength / 2
            intLower = policy.MinPasswordLength / 2
        End If
        ' These sets leave out I, O, l, o and 0, and each call draws its characters only from the
        ' string it is given.
        Dim strUpper As String = GeneratePassword("ABCDEFGHJKLMNPQRSTUVWXYZ", intUpper)
        Dim strLower As String = GeneratePassword("abcdefghijkmnpqrstuvwxyz", intLower)
        Dim strNum As String = GeneratePassword("123456789", 1)
        txtNewPassword.Text = strUpper & strLower & strNum
        txtcnfPassword.Text = strUpper & strLower & strNum
        ' A TextBox in Password mode does not render its Text, so the value attribute is set too;
        ' this keeps the generated password in the boxes when MaskPassword is on.
        txtNewPassword.Attributes("value") = strUpper & strLower & strNum
        txtcnfPassword.Attributes("value") = strUpper & strLower & strNum
        lblStatus.ForeColor = Color.Green
        lblStatus.Text = "The Random Password Generated is: " & strUpper & strLower & strNum

    End Sub

    ' Generates a random password.
    '==========================================================================
    Function GeneratePassword(ByVal strCharacters As String, ByVal intLength As Integer) As String
        Dim i As Integer
        Dim strPassword As String
        Dim intRnd As Integer
        ' Four bytes, indexes 0 to 3, are exactly what ToUInt32 reads below.
        Dim bytRandom(3) As Byte
        strPassword = ""
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider()
            For i = 1 To intLength
                rng.GetBytes(bytRandom)
                ' The random 32-bit value is reduced modulo the set's length and shifted to Mid's
                ' 1-based index: with 24 characters, a value of 50 gives 50 mod 24 = 2, then 3,
                ' which picks "C". Math.Max keeps the divisor at least 1, so an empty set yields
                ' index 1 and Mid returns an empty string.
                intRnd = CInt(BitConverter.ToUInt32(bytRandom, 0) Mod CUInt(Math.Max(Len(strCharacters), 1))) + 1
                strPassword = strPassword & Mid(strCharacters, intRnd, 1)
            Next
        End Using
        Return strPassword
    End Function 'GeneratePassword
    '==========================================================================
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' SessionTimeout is read as minutes; a missing or non-numeric setting makes CInt throw
        ' here.
        Session.Timeout = CInt(ConfigurationManager.AppSettings("SessionTimeout")) 'set timeout for session 
        Dim intStartWarning As Integer = 1 'set to start the warning message in a minutue before sesion timeout if need more time assign 2 or more
        ' With a 20-minute timeout this gives (20 - 1) * 60000 = 1,140,000 ms. mintTimeout and
        ' mstrLoginURL are protected fields that no method in this class reads.
        mintTimeout = (Session.Timeout - intStartWarning) * 60000 'convert to milliseconds
        'aspnet resolve url relative to the app wwwroot and return the url to the endsession login
        mstrLoginURL = ResolveUrl("~/endsession.aspx")
    End Sub

    '==========================================================================
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' A failure in this block is traced and shown in the status label; the controls stay as
        ' they were before the failing step.
        Try
            obAdsi.Initialize()
            ' CBool of a missing session value gives False, so an account with no stored state
            ' counts as unlocked and as disabled, which enables the enable button.
            Userlocked = CBool(Session("IsLocked"))
            SelectedUser = CType(Session("SelectedUser"), String)
            UserEnabled = CBool(Session("IsEnabled"))
            ' With no selected user the request ends here, so no button handler runs against an
            ' empty account.
            If String.IsNullOrEmpty(SelectedUser) Then Response.Redirect("SearchUsers.aspx", True)
            ' Response.Redirect with True ends the request by throwing ThreadAbortException, so
            ' this point is reached only when a user is selected.
            Page.Title = "Modify User " & SelectedUser
            lblUser.Text = "Modify User " & SelectedUser

            'make reset panel disabled if not user being modified
            If SelectedUser.Length = 0 Then
                Me.PanelUserReset.Enabled = False
                btnChangePW.ImageUrl = "~/Images/ResetPasswordDisabled.gif"
                btnChangePW.Enabled = False
                Me.lblReset.ForeColor = Color.Gray
            Else
                Me.PanelUserReset.Enabled = True
                btnChangePW.ImageUrl = "~/Images/ResetPassword.gif"
                btnChangePW.Enabled = True
                Me.lblReset.ForeColor = Color.Black
            End If

            If Userlocked Then
                Me.PanelUnlock.Enabled = True
                btnUnlock.ImageUrl = "~/Images/UserUnlock.gif"
                btnUnlock.Enabled = True
                Me.lblUnlock.ForeColor = Color.Black
            Else
                Me.PanelUnlock.Enabled = False
                btnUnlock.ImageUrl = "~/Images/UserUnlockDisabled.gif"
                btnUnlock.Enabled = False
                Me.lblUnlock.ForeColor = Color.Gray
            End If
            If Not UserEnabled Then
                Me.PanelEnable.Enabled = True
                btnEnable.ImageUrl = "~/Images/UserEnable.gif"
                btnEnable.Enabled = True
                Me.lblEnable.ForeColor = Color.Black
            Else
                Me.PanelEnable.Enabled = False
                btnEnable.ImageUrl = "~/Images/UserEnableDisabled.gif"
                btnEnable.Enabled = False
                Me.lblEnable.ForeColor = Color.Gray
            End If

            Dim strError As String = ""
            Dim policy As PasswordSecurityPolicy = Nothing
            Dim userPolicy As String
            ' The entry is looked up only to read its PSO, and it is disposed of straight away
            ' whether or not a PSO was found.
            Dim de As System.DirectoryServices.DirectoryEntry = obAdsi.GetUser(SelectedUser, strError)
            If (de IsNot Nothing) Then policy = obAdsi.GetPSO(de)
            If (de IsNot Nothing) Then de.Dispose()
            userPolicy = ""
            If policy IsNot Nothing Then
                ' Storing the PSO lets btnRandom_Click use its minimum length on a later postback
                ' without another lookup.
                Session.Add("Policy", policy)
                Me.lblPolicy.Text = "Policy: PSO: " & policy.Name
                'show only if enabled--
                If Not (policy.MinimumPasswordAge.Days = 0 And policy.MaximumPasswordAge.Days = 0 _
                   And policy.MinimumPasswordLength = 0 And policy.PasswordHistoryLength = 0) Then
                    If policy.MinimumPasswordAge.Days > 0 Then userPolicy = "Minimum Password Age :" & policy.MinimumPasswordAge.Days & "<br />"
                    If policy.MaximumPasswordAge.Days > 0 Then userPolicy = userPolicy & "Maximum Password Age :" & policy.MaximumPasswordAge.Days & "<br />"
                    If policy.MinimumPasswordLength > 0 Then userPolicy = userPolicy & "Minimum Password Length :" & policy.MinimumPasswordLength & "<br />"
                    If policy.PasswordHistoryLength > 0 Then userPolicy = userPolicy & "Minimum History Length :" & policy.PasswordHistoryLength & "<br />"
                    If policy.PasswordComplexityEnabled Then userPolicy = userPolicy & "Password Complexity :" & IIf(policy.PasswordComplexityEnabled, "Yes", "No") & "<br />"
                End If
            Else

                'get domain policy
                Dim domainpolicy As New DomainAccountPolicy()
                ' The stale PSO from an earlier user is removed, so btnRandom_Click falls back to
                ' the domain policy for this one.
                Session.Remove("Policy")
                Me.lblPolicy.Text = "Policy: Domain: "
                If Not (domainpolicy.MinPasswordAge.Days = 0 And domainpolicy.MaxPasswordAge.Days = 0 _
                   And domainpolicy.MinPasswordLength = 0 And domainpolicy.PasswordHistoryLength = 0) Then
                    If domainpolicy.MinPasswordAge.Days > 0 Then userPolicy = "Minimum Password Age :" & domainpolicy.MinPasswordAge.Days & "<br />"
                    If domainpolicy.MaxPasswordAge.Days > 0 Then userPolicy = userPolicy & "Maximum Password Age :" & domainpolicy.MaxPasswordAge.Days & "<br />"
                    If domainpolicy.MinPasswordLength > 0 Then userPolicy = userPolicy & "Minimum Password Length :" & domainpolicy.MinPasswordLength & "<br />"
                    If domainpolicy.PasswordHistoryLength > 0 Then userPolicy = userPolicy & "Minimum History Length :" & domainpolicy.PasswordHistoryLength & "<br />"
                    If domainpolicy.PasswordComplexity Then userPolicy = userPolicy & "Password Complexity :" & IIf(domainpolicy.PasswordComplexity, "Yes", "No") & "<br />"
                End If

            End If
            ' The requirement labels are filled only when some rule was found; otherwise they keep
            ' their markup values.
            If userPolicy.Length > 0 Then
                lblPasswordReq.Text = "Password Requirements:"
                lblPasswordReq1.Text = userPolicy
            End If
        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            Tracing.WriteLog(ex)
            lblStatus.ForeColor = Color.Red
            lblStatus.Text = ex.Message
        End Try

        If Not IsPostBack Then

            ' The reset form starts hidden on first load and appears only after btnChangePW is
            ' clicked.
            PanelReset.Visible = False
            'check password set to plain or masked set in the WebConfig appSettings
            'set MaskPassword to yes to enable masked password.
            If ConfigurationManager.AppSettings("MaskPassword").Equals("yes", StringComparison.CurrentCultureIgnoreCase) Then
                ' The text mode is set only on the first request; postbacks keep the mode set
                ' here.
                txtNewPassword.TextMode = TextBoxMode.Password
                txtcnfPassword.TextMode = TextBoxMode.Password
            Else
                txtNewPassword.TextMode = TextBoxMode.SingleLine
                txtcnfPassword.TextMode = TextBoxMode.SingleLine
            End If

        End If

    End Sub


    '==========================================================================
    Protected Sub btnUnlock_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnUnlock.Click

        Dim strError As String = ""
        If obAdsi.UnlockAccount(Membership.GetUser().UserName, SelectedUser, strError) Then
            ' Page_Load has already built this response's panels from the old session value, so
            ' the unlock panel changes to disabled on the next request.
            Session("IsLocked") = False
            lblStatus.ForeColor = Color.Green
            lblStatus.Text = "Unlock Successfull!"
        Else
            lblStatus.ForeColor = Color.Red
            ' An error that does not start with "(" keeps only the text before its first "(":
            ' "Access denied (details)" becomes "Access denied ". One with no "(" is kept whole.
            If strError.IndexOf("(") <> 0 Then strError = strError.Split("("c)(0)
            lblStatus.Text = "Unlock Unsuccessfull! " & "(" & strError & ")"
        End If
    End Sub

    '==========================================================================
    Protected Sub btnChangePW_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnChangePW.Click
        ' Only the form is shown; the reset itself happens in btnResetPW_Click.
        PanelReset.Visible = True

    End Sub


    '==========================================================================
    Protected Sub btnEnable_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnEnable.Click

        Dim strError As String = ""
        If obAdsi.EnableAccount(Membership.GetUser().UserName, SelectedUser, strError) Then
            ' As with unlocking, the enable panel reflects this new value from the next Page_Load.
            Session("IsEnabled") = True
            lblStatus.ForeColor = Color.Green
            lblStatus.Text = "Enable Successfull!"
        Else
            lblStatus.ForeColor = Color.Red
            ' Same trimming as in btnUnlock_Click: the text before the first "(" is kept unless
            ' the message starts with "(".
            If strError.IndexOf("(") <> 0 Then strError = strError.Split("("c)(0)
            lblStatus.Text = "Enable Unsuccessfull! " & "(" & strError & ")"
        End If
    End Sub

End Class
