' Lets a user change their directory password after their current credentials pass the membership
' provider's check. Page_Load prepares the shared ADSI helper and the form, and a change to the
' user name runs UpdatePolicyData. That method looks the user up, enables or disables the password
' boxes, and shows either the user's own PSO or the domain account policy. It keeps the PSO in
' session so btnRandom_Click can size a generated password from it. btnChangePW_Click checks the
' confirmation, validates the old password, then resets the password through the helper.
Imports System.Security.Principal
Imports System
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Security
Imports System.Web.UI
Imports System.Configuration.ConfigurationManager
Imports System.Web.Mail
Imports System.Web.Profile
Imports System.Security.Cryptography

Imports BraleTo.ADS
Imports System.DirectoryServices


'''' Change Password

Partial Class ChangePassword
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by every handler on the page and created anew on each request. Page_Load calls
    ''' Initialize before any click or TextChanged handler runs, because Load comes before postback
    ''' events.
    ''' </summary>
    Dim obAdsi As New BraleTo.ADS.ADSIUtil

#Region " btnChangePW_Click event handler "

    Protected Sub btnChangePW_Click( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles btnChangePW.Click
        Dim lResult As Integer
        Dim lMessage As String = ""
        lResult = 0

        'Check that the New Password Fields Match
        lResult = String.Compare(txtNewPassword.Text, txtcnfPassword.Text, False)

        ' String.Compare with ignoreCase False is case-sensitive, so "Secret1" and "secret1" count
        ' as a mismatch.
        If (lResult <> 0) Then
            lblStatus.ForeColor = System.Drawing.Color.Red
            lblStatus.Text = "Password Confirmation does not match!"
            Exit Sub
        End If

        'Get Application Name from Web.Config File
        Try
            ' Reading ApplicationName makes the Membership class load its provider configuration,
            ' so a broken setup is logged and reported here rather than during validation.
            Dim applicationNameAttrib As String = Membership.ApplicationName
            lblStatus.ForeColor = System.Drawing.Color.Blue
        Catch ex As Exception
            Tracing.WriteLog(ex)
            lblStatus.ForeColor = System.Drawing.Color.Red
            lblStatus.Text = "Error: Unable to Load settings"
            Exit Sub
        End Try

        ' Attempt to Validate User Provided Login and Password
        If Membership.ValidateUser(txtUserName.Text, txtPassword.Text) Then

            ' Attempt to Change the User's Password
            If obAdsi.ResetPassword(txtUserName.Text, txtUserName.Text, txtNewPassword.Text, lMessage, -1) Then
                lblStatus.ForeColor = System.Drawing.Color.Blue
                lblStatus.Text = "Password Change Successfull!"
            Else
                ' lMessage is passed to ResetPassword and shown in brackets, for example "Password
                ' Change Unsuccessfull! (reason)".
                lblStatus.ForeColor = System.Drawing.Color.Red
                lblStatus.Text = "Password Change Unsuccessfull! ("
                lblStatus.Text += lMessage & ")"
            End If

        Else
            ' The text is the same for an unknown user and a wrong password.
            lblStatus.ForeColor = System.Drawing.Color.Red
            lblStatus.Text = "Invalid UserName or Password"
        End If

    End Sub

#End Region

#Region " Page_Load event handler "

    Protected Sub Page_Load( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles Me.Load

        Dim lGuest As String
        Dim lUser As String

        ' Only whether IsGuest is present and non-empty matters; any value hides the master page's
        ' image button.
        lGuest = Request.QueryString("IsGuest")
        lUser = Request.QueryString("UserName")

        Dim obImageButton As ImageButton
        ' FindControl returns Nothing when the master page has no such control, which is why both
        ' branches below check for Nothing.
        obImageButton = CType(Master.FindControl("ImageButton1"), ImageButton)

        obAdsi.Initialize()

        If Not String.IsNullOrEmpty(lGuest) Then
            If Not obImageButton Is Nothing Then obImageButton.Visible = False
        Else
            If Not obImageButton Is Nothing Then obImageButton.Visible = True
        End If

        ' The name is prefilled only on the first request, so a name typed before a postback is
        ' not overwritten.
        If Not IsPostBack AndAlso Not String.IsNullOrEmpty(lUser) Then
            txtUserName.Text = lUser
        End If

        ' Pressing Enter anywhere in the form triggers the password change.
        Form.DefaultButton = btnChangePW.UniqueID

        ' The MaskPassword key must exist in appSettings. The comparison ignores case, so "YES"
        ' masks the fields and any other value shows plain text.
        If (AppSettings("MaskPassword").Equals("yes", StringComparison.CurrentCultureIgnoreCase)) Then
            txtPassword.TextMode = System.Web.UI.WebControls.TextBoxMode.Password
            txtNewPassword.TextMode = System.Web.UI.WebControls.TextBoxMode.Password
            txtcnfPassword.TextMode = System.Web.UI.WebControls.TextBoxMode.Password
        Else
            txtPassword.TextMode = System.Web.UI.WebControls.TextBoxMode.SingleLine
            txtNewPassword.TextMode = System.Web.UI.WebControls.TextBoxMode.SingleLine
            txtcnfPassword.TextMode = System.Web.UI.WebControls.TextBoxMode.SingleLine
        End If

        ' Set Focus on the UserName TextBox Control
        txtUserName.Focus()
    End Sub

    Private Sub UpdatePolicyData()
        Dim instance As PasswordSecurityPolicy = Nothing
        Dim lMessage As String = ""

        Dim obUser As DirectoryEntry = obAdsi.GetUser(txtUserName.Text, lMessage)

        ' A found user clears the status and enables the password boxes. A failed lookup shows the
        ' lookup message and disables the boxes.
        If obUser IsNot Nothing Then
            instance = obAdsi.GetPSO(obUser)

            txtPassword.Enabled = True
            txtNewPassword.Enabled = True
            txtcnfPassword.Enabled = True
            lblStatus.Text = ""
        Else
            lblStatus.Text = lMessage

            txtPassword.Enabled = False
            txtNewPassword.Enabled = False
            txtcnfPassword.Enabled = False
        End If

        Dim lPasswordPolicy As String
        lPasswordPolicy = ""

        'Setup Policy Labels
        If instance IsNot Nothing Then
            ' The PSO stored here is read by btnRandom_Click. The other branch removes it, so a
            ' previous user's PSO cannot size a password for this one.
            Session.Add("Policy", instance)
            lblPolicy.Text = "Policy: PSO: " & instance.Name

            ' When all four numeric settings are zero, no requirement is listed, even if
            ' complexity is on. The complexity line is added only when it is enabled, so its IIf
            ' always yields "Yes".
            If Not (instance.MinimumPasswordAge.Days = 0 And instance.MaximumPasswordAge.Days = 0 And instance.MinimumPasswordLength = 0 And instance.PasswordHistoryLength = 0) Then
                If instance.MinimumPasswordAge.Days > 0 Then lPasswordPolicy = "Minimum Password Age :" & instance.MinimumPasswordAge.Days & "<br />"
                If instance.MaximumPasswordAge.Days > 0 Then lPasswordPolicy = lPasswordPolicy & "Maximum Password Age :" & instance.MaximumPasswordAge.Days & "<br />"
                If instance.MinimumPasswordLength > 0 Then lPasswordPolicy = lPasswordPolicy & "Minimum Password Length :" & instance.MinimumPasswordLength & "<br />"
                If instance.PasswordHistoryLength > 0 Then lPasswordPolicy = lPasswordPolicy & "Minimum History Length :" & instance.PasswordHistoryLength & "<br />"
                If instance.PasswordComplexityEnabled Then lPasswordPolicy = lPasswordPolicy & "Password Complexity :" & IIf(instance.PasswordComplexityEnabled, "Yes", "No") & "<br />"
            End If
        Else

            Dim domainPolicy As New DomainAccountPolicy
            Session.Remove("Policy")
            lblPolicy.Text = "Policy: Domain: "
            If Not (domainPolicy.MinPasswordAge.Days = 0 And domainPolicy.MaxPasswordAge.Days = 0 And domainPolicy.MinPasswordLength = 0 And domainPolicy.PasswordHistoryLength = 0) Then
                If domainPolicy.MinPasswordAge.Days > 0 Then lPasswordPolicy = "Minimum Password Age :" & domainPolicy.MinPasswordAge.Days & "<br />"
                If domainPolicy.MaxPasswordAge.Days > 0 Then lPasswordPolicy = lPasswordPolicy & "Maximum Password Age :" & domainPolicy.MaxPasswordAge.Days & "<br />"
                If domainPolicy.MinPasswordLength > 0 Then lPasswordPolicy = lPasswordPolicy & "Minimum Password Length :" & domainPolicy.MinPasswordLength & "<br />"
                If domainPolicy.PasswordHistoryLength > 0 Then lPasswordPolicy = lPasswordPolicy & "Minimum History Length :" & domainPolicy.PasswordHistoryLength & "<br />"
                If domainPolicy.PasswordComplexity Then lPasswordPolicy = lPasswordPolicy & "Password Complexity :" & IIf(domainPolicy.PasswordComplexity, "Yes", "No") & "<br />"
            End If
        End If

        ' When nothing was collected, both requirement labels keep the text from the previous
        ' postback.
        If lPasswordPolicy.Length > 0 Then
            lblPasswordReq.Text = "Password Requirements:"
            lblPasswordReq1.Text = lPasswordPolicy
        End If

    End Sub

    Protected Sub btnRandom_Click( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles btnRandom.Click
        Dim lPwMinUpper As Integer
        Dim lPwMinLower As Integer
        Dim Pass1 As String
        Dim Pass2 As String
        Dim Pass3 As String

        'Check To see if also Needs Policy Requirements
        If Not Session("Policy") Is Nothing Then
            Dim PolicySet As PasswordSecurityPolicy = CType(Session("Policy"), PasswordSecurityPolicy)

            ' The minimum length is halved and CInt rounds half to even. Length 7 gives 3.5, then
            ' 4 upper, 4 lower and 1 digit, 9 characters. Length 9 gives 4.5, then 4, 4 and 1,
            ' also 9. Length 0 yields a single digit.
            lPwMinUpper = CInt(PolicySet.MinimumPasswordLength / 2)
            lPwMinLower = CInt(PolicySet.MinimumPasswordLength / 2)
        Else
            Dim PolicySet As New DomainAccountPolicy

            lPwMinUpper = CInt(PolicySet.MinPasswordLength / 2)
            lPwMinLower = CInt(PolicySet.MinPasswordLength / 2)
        End If

        ' The password is always upper-case letters, then lower-case letters, then one digit.
        ' These sets leave out I, O, l, o and 0.
        Pass1 = GeneratePassword("ABCDEFGHJKLMNPQRSTUVWXYZ", lPwMinUpper)
        Pass2 = GeneratePassword("abcdefghijkmnpqrstuvwxyz", lPwMinLower)
        Pass3 = GeneratePassword("123456789", 1)

        txtNewPassword.Text = Pass1 + Pass2 + Pass3
        txtcnfPassword.Text = Pass1 + Pass2 + Pass3
        ' A TextBox in Password mode does not render its Text back to the browser, so the value
        ' attribute is set directly to make the generated password appear in both boxes.
        txtNewPassword.Attributes("value") = Pass1 + Pass2 + Pass3
        txtcnfPassword.Attributes("value") = Pass1 + Pass2 + Pass3

        lblStatus.ForeColor = System.Drawing.Color.Blue
        ' The generated password is also shown in clear in the status label.
        lblStatus.Text = "The Random Password Generated is: " + Pass1 + Pass2 + Pass3
    End Sub

    'Generate Random Password
    Function GeneratePassword(ByVal strCharacters As String, _
      ByVal intLength As Integer) As String
        Dim strPassword As String
        Dim intCounter As Integer
        Dim intNumber As Integer
        ' The upper bound of 3 gives four bytes, exactly what ToUInt32 reads.
        Dim bytRandom(3) As Byte

        strPassword = ""
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            For intCounter = 1 To intLength
                If Len(strCharacters) > 0 Then
                    rng.GetBytes(bytRandom)
                    ' The random 32-bit value modulo the set length gives a zero-based index, and
                    ' +1 converts it for Mid's one-based position. For example, 50 with 9 digits
                    ' gives 50 Mod 9 = 5, then position 6, which is "6".
                    intNumber = CInt(BitConverter.ToUInt32(bytRandom, 0) Mod CUInt(Len(strCharacters))) + 1
                Else
                    ' With an empty set, Mid returns an empty string, so the result is empty. An
                    ' intLength of zero or less skips the loop and also returns "".
                    intNumber = 1
                End If
                strPassword = strPassword & _
                   Mid(strCharacters, intNumber, 1)
            Next
        End Using

        ' Return Generated Password
        Return strPassword
    End Function
#End Region

    Protected Sub txtUserName_TextChanged( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles txtUserName.TextChanged

        ' Refreshes the policy display and the session PSO for the new name. SetFocus is called
        ' after Page_Load's Focus call and replaces it, so focus moves to the current-password
        ' box.
        UpdatePolicyData()
        Me.SetFocus(txtPassword)

    End Sub
End Class
