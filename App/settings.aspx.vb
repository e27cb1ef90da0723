Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.Configuration
Imports System.Configuration
Imports BraleTo.ADS
Imports System.Web.SessionState
Imports System.Drawing

Partial Public Class Settings
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Intellisense"
    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' The CType cast throws if the configured profile object is not a DefaultProfile, so
            ' this property only works when the default profile type is in use.
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As System.Web.HttpApplication
        Get
            ' Returns the HttpApplication instance that is serving the current request.
            Return Context.ApplicationInstance
        End Get
    End Property
#End Region

#Region "Events"


    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

    End Sub

    ''' <summary>
    ''' Runs on every request, including postbacks, and is the only place that sets _IsAdmin. A new
    ''' page instance starts each request with the flag False, so the button handlers depend on Load
    ''' running before postback events. The form is filled only on the first GET, so on a postback
    ''' the values the user typed survive and reach UpdateConfig.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            Dim provider As MembershipProvider = Membership.Provider

            ' Check User is authorized to access this area " 
            Try

                ' Group membership is checked against the directory on every request. If nobody is
                ' logged in, Membership.GetUser() returns Nothing and reading UserName throws. The
                ' inner Catch then handles that case by logging it and sending the user to the
                ' login page.
                Dim objADSIUtil As New ADSIUtil()
                objADSIUtil.Initialize()
                If objADSIUtil.IsUserInGroup(Membership.GetUser().UserName, "Domain Admins") = True Then
                    _IsAdmin = True
                    If Not IsPostBack Then
                        ReadWebConfig()
                    End If
                Else
                    ' The message is carried in Session to Default.aspx. Because Redirect is
                    ' called with False, the rest of the page lifecycle still runs, but _IsAdmin
                    ' stays False, so every button handler exits at once.
                    Session("DefaultError") = "Access Denied!"
                    Response.Redirect("Default.aspx", False)


                End If
            Catch ex As Exception

                Tracing.WriteLog(ex)
                ' Any failure of the admin check leaves _IsAdmin False and redirects to the login
                ' page, so no settings are loaded.
                FormsAuthentication.RedirectToLoginPage()

            End Try
        Catch ex As Exception
            Tracing.WriteLog(ex)
            ' This is reached only when something outside the inner Try throws. The form is still
            ' filled if admin rights were already confirmed.
            If Not IsPostBack AndAlso _IsAdmin Then ReadWebConfig()
        End Try


    End Sub


    ''' <summary>
    ''' Opens the application's root web.config and copies four sections (appSettings,
    ''' connectionStrings, identity and membership) into the form. Password boxes are filled through
    ''' the rendered value attribute rather than Text, so the browser posts them back and
    ''' UpdateConfig reads them as Text. A missing key makes Settings(...) return Nothing and .Value
    ''' throw. The Catch reports that, and controls filled before that point keep their values.
    ''' </summary>
    Private Sub ReadWebConfig()

        Try
            Dim config As System.Configuration.Configuration
            Dim appSettings As AppSettingsSection
            config = WebConfigurationManager.OpenWebConfiguration("~")
            appSettings = CType(config.GetSection("appSettings"), AppSettingsSection)
            Dim connectionStrings As ConnectionStringsSection = CType(config.GetSection("connectionStrings"), ConnectionStringsSection)
            Dim idSection As IdentitySection = CType(config.GetSection("system.web/identity"), IdentitySection)
            Dim membershipSection As MembershipSection = CType(config.GetSection("system.web/membership"), MembershipSection)

            ' read settings

            ' Read the settings
            txtAdmin.Text = appSettings.Settings("DomainAdmin").Value
            txtPassword.Attributes("value") = appSettings.Settings("DomainPassword").Value
            txtDomain.Text = connectionStrings.ConnectionStrings("ADConnectionString").ConnectionString
            Dim selectedvalue As String = appSettings.Settings("MaskPassword").Value
            ' Only the exact string "no" selects item 1; any other value, such as "No" or "",
            ' selects item 0. UpdateConfig writes "yes" for item 0 and "no" otherwise, so a save
            ' followed by a read round-trips.
            If selectedvalue = "no" Then
                Me.RadioButtonList1.Items(1).Selected = True

            Else
                Me.RadioButtonList1.Items(0).Selected = True
            End If
            Me.txtSerialNo.Text = DirectCast(appSettings.Settings("SerialNumber"), KeyValueConfigurationElement).Value
            Me.txtTimeout.Text = appSettings.Settings("SessionTimeout").Value

            ' ReadIdentity
            Me.txtIdentityAdmin.Text = idSection.UserName
            Me.txtIdentityPassword.Attributes("value") = idSection.Password


            ' read connection user and password for AD Connection string user running sentinel
            Me.txtConnectionUser.Text = membershipSection.Providers("MyADMembershipProvider").Parameters("connectionUsername")
            Me.txtConnectionPassword.Attributes("value") = membershipSection.Providers("MyADMembershipProvider").Parameters("connectionPassword")

            'One Click Reset settings
            If Boolean.Parse(appSettings.Settings("OneClickReset").Value) Then
                'OCR is enabled so set flag
                _LoadingFlag = True
                ' Boolean.Parse above accepts only "True" or "False" (case-insensitive). A value
                ' like "yes" throws FormatException, which jumps to the Catch and leaves the OCR
                ' controls unset. UpdateConfig writes Checked.ToString, which always parses.
                ' _LoadingFlag is raised while these controls are set and cleared once they are
                ' done.
                Me.chkOCR.Checked = True
                'force OCR NewPassword checkbox
                Me.chkOCRForce.Checked = CBool(appSettings.Settings("OneClickResetForce").Value)
                Me.chkOCRForce.Enabled = True


                ' OCR New password
                Me.txtOCRPassword.Attributes("value") = appSettings.Settings("OneClickResetPassword").Value
                Me.txtOCRPassword.Enabled = True
                _LoadingFlag = False

            Else
                Me.chkOCR.Checked = False
                Me.chkOCRForce.Checked = False
                Me.chkOCRForce.Enabled = False
                ' With One Click Reset off, the stored reset password is not shown and both
                ' dependent controls are disabled, the same state chkOCR_CheckedChanged produces
                ' when the box is unchecked.
                Me.txtOCRPassword.Attributes("value") = ""
                Me.txtOCRPassword.Enabled = False

            End If


        Catch ex As Exception
            ' Read errors are shown in red on lblError, and the method does not rethrow.
            Tracing.WriteLog(ex)
            Me.lblError.ForeColor = System.Drawing.Color.Red
            Me.lblError.Text = "Unable to read settings:" & ex.Message
        End Try
    End Sub


    ''' <summary>
    ''' This flag is True only inside ReadWebConfig's OCR branch; while it is set,
    ''' chkOCR_CheckedChanged does nothing.
    ''' </summary>
    Private _LoadingFlag As Boolean 'indicates if the data is loading - used to stop change events from firing in pages
    Private _IsAdmin As Boolean 'set in Page_Load when the current user is a member of Domain Admins
    ''' <summary>
    ''' Mirror of ReadWebConfig: every control is written back to the same keys and the file is
    ''' saved once at the end. There is no Try here, so a missing key or a failed save propagates to
    ''' btnSaveSettings_Click. Edits before a failing line stay in memory only, because the file is
    ''' written only by config.Save. In ASP.NET, changing web.config restarts the application.
    ''' </summary>
    Private Sub UpdateConfig()


        Dim config As System.Configuration.Configuration
        Dim appSettings As AppSettingsSection

        config = WebConfigurationManager.OpenWebConfiguration("~")
        appSettings = CType(config.GetSection("appSettings"), AppSettingsSection)
        Dim connectionStrings As ConnectionStringsSection = CType(config.GetSection("connectionStrings"), ConnectionStringsSection)
        Dim idSection As IdentitySection = CType(config.GetSection("system.web/identity"), IdentitySection)
        Dim membershipSection As MembershipSection = CType(config.GetSection("system.web/membership"), MembershipSection)

        ' Write the settings
        appSettings.Settings("DomainAdmin").Value = Me.txtAdmin.Text
        appSettings.Settings("DomainPassword").Value = Me.txtPassword.Text
        ' The whole text box content becomes the AD connection string, and it is not checked here.
        connectionStrings.ConnectionStrings("ADConnectionString").ConnectionString = Me.txtDomain.Text

        'One click reset settings
        appSettings.Settings("OneClickReset").Value = Me.chkOCR.Checked.ToString
        appSettings.Settings("OneClickResetForce").Value = Me.chkOCRForce.Checked.ToString
        appSettings.Settings("OneClickResetPassword").Value = Me.txtOCRPassword.Text

        ' Item 0 means "yes", matching the read logic in ReadWebConfig.
        If Me.RadioButtonList1.Items(0).Selected Then
            appSettings.Settings("MaskPassword").Value = "yes"
        Else
            appSettings.Settings("MaskPassword").Value = "no"
        End If
     

        DirectCast(appSettings.Settings("SerialNumber"), KeyValueConfigurationElement).Value = Me.txtSerialNo.Text
        ' SessionTimeout is stored exactly as typed; any input checking rests on Validator1 in the
        ' click handler.
        appSettings.Settings("SessionTimeout").Value = Me.txtTimeout.Text

        ' WriteIdentity
        idSection.UserName = Me.txtIdentityAdmin.Text
        idSection.Password = Me.txtIdentityPassword.Text


        ' Write connection user and password to AD
        membershipSection.Providers("MyADMembershipProvider").Parameters("connectionUsername") = Me.txtConnectionUser.Text
        ' After the provider parameters are set, config.Save() writes every section changed above
        ' in one operation.
        membershipSection.Providers("MyADMembershipProvider").Parameters("connectionPassword") = Me.txtConnectionPassword.Text

        'Write to Web Config
        config.Save()
    End Sub


    ''' <summary>
    ''' Protects four sections with the DPAPI provider. The result is tied to the machine's key
    ''' store, so the encrypted file can only be read on that machine. Only appSettings' IsProtected
    ''' decides the branch, so the four sections are assumed to be protected or unprotected
    ''' together.
    ''' </summary>
    Private Sub EncryptAppSettings()
        Dim config As System.Configuration.Configuration
        Dim appSettings As AppSettingsSection
        Dim connectionStrings As ConnectionStringsSection
        Dim idSection As IdentitySection
        Dim membershipSection As MembershipSection

        Try

            config = WebConfigurationManager.OpenWebConfiguration(Request.ApplicationPath)
            appSettings = CType(config.GetSection("appSettings"), AppSettingsSection)
            connectionStrings = CType(config.GetSection("connectionStrings"), ConnectionStringsSection)
            idSection = CType(config.GetSection("system.web/identity"), IdentitySection)
            membershipSection = CType(config.GetSection("system.web/membership"), MembershipSection)


            ' If appSettings is already protected, none of the four sections is touched, even if
            ' another one is not protected.
            If Not appSettings.SectionInformation.IsProtected Then


                ' Encrypt the section.
                appSettings.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                connectionStrings.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                idSection.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
                membershipSection.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")

                ' ForceSave makes Save(Modified) write these sections even though only their
                ' protection changed, not their values.
                appSettings.SectionInformation.ForceSave = True
                connectionStrings.SectionInformation.ForceSave = True
                idSection.SectionInformation.ForceSave = True
                membershipSection.SectionInformation.ForceSave = True

                config.Save(ConfigurationSaveMode.Modified)

                Me.lblError.ForeColor = System.Drawing.Color.Green
                Me.lblError.Text = "Settings successfully encrypted"

            Else
                Me.lblError.ForeColor = System.Drawing.Color.Green
                Me.lblError.Text = "Settings already encrypted!"
            End If

        Catch exp As Exception
            Tracing.WriteLog(exp)
            Me.lblError.ForeColor = System.Drawing.Color.Red
            Me.lblError.Text = "Unable to encrypt settings:" & exp.Message
        End Try

    End Sub

    ''' <summary>
    ''' Reverses EncryptAppSettings for the same four sections. As there, appSettings' protection
    ''' state alone decides whether anything is done.
    ''' </summary>
    Private Sub DecryptAppSettings()
        Dim config As System.Configuration.Configuration
        Dim appSettings As AppSettingsSection
        Dim connectionStrings As ConnectionStringsSection
        Dim idSection As IdentitySection
        Dim membershipSection As MembershipSection


        Try
            config = WebConfigurationManager.OpenWebConfiguration(Request.ApplicationPath)
            appSettings = CType(config.GetSection("appSettings"), AppSettingsSection)
            connectionStrings = CType(config.GetSection("connectionStrings"), ConnectionStringsSection)
            idSection = CType(config.GetSection("system.web/identity"), IdentitySection)
            membershipSection = CType(config.GetSection("system.web/membership"), MembershipSection)


            If appSettings.SectionInformation.IsProtected Then


                ' Decrypt the section.
                appSettings.SectionInformation.UnprotectSection()
                connectionStrings.SectionInformation.UnprotectSection()
                idSection.SectionInformation.UnprotectSection()
                membershipSection.SectionInformation.UnprotectSection()

                appSettings.SectionInformation.ForceSave = True
                connectionStrings.SectionInformation.ForceSave = True
                idSection.SectionInformation.ForceSave = True
                membershipSection.SectionInformation.ForceSave = True


                config.Save(ConfigurationSaveMode.Modified)

                Me.lblError.ForeColor = System.Drawing.Color.Green
                Me.lblError.Text = "Settings successfully decrypted"

            Else
                Me.lblError.ForeColor = System.Drawing.Color.Green
                Me.lblError.Text = "Settings already decrypted!"
            End If

        Catch exp As Exception
            Tracing.WriteLog(exp)
            Me.lblError.ForeColor = System.Drawing.Color.Red
            Me.lblError.Text = "Unable to decrypt settings:" & exp.Message

        End Try

    End Sub

    Protected Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit

    End Sub

    ''' <summary>
    ''' _IsAdmin was set by Page_Load earlier in this same request, so non-admins cannot save.
    ''' Validator1 is checked directly rather than through Page.IsValid.
    ''' </summary>
    Protected Sub btnSaveSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveSettings.Click

        If Not _IsAdmin Then
            Exit Sub
        End If

        If Not Validator1.IsValid Then
            Exit Sub
        End If

        Try

            UpdateConfig()
            Me.lblError.ForeColor = System.Drawing.Color.Green
            Me.lblError.Text = "Settings saved successfully"
        Catch ex As Exception

            Tracing.WriteLog(ex)
            Me.lblError.ForeColor = System.Drawing.Color.Red
            Me.lblError.Text = "Unable to save settings:" & ex.Message
        End Try

        ' Reloads from disk whether or not the save worked. On success the form shows the stored
        ' values; on failure the user's edits are replaced by what is in the file, while lblError
        ' keeps the error text.
        ReadWebConfig()

    End Sub

    ''' <summary>
    ''' Order matters: "&amp;" must be replaced first. For example, "a&lt;b" becomes "a&amp;lt;b".
    ''' If "&amp;" were replaced last, it would become "a&amp;amp;lt;b".
    ''' </summary>
    Private Function EncodeSpecial(ByVal input As String) As String


        input = input.Replace("&", "&amp;")
        input = input.Replace("<", "&lt;")
        input = input.Replace(">", "&gt;")
        input = input.Replace("""", "&quot;")
        input = input.Replace("'", "&apos;")

        Return input

    End Function

    ''' <summary>
    ''' Encrypting is allowed only when Page_Load confirmed Domain Admins membership during this
    ''' request.
    ''' </summary>
    Protected Sub btnEncryptSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEncryptSettings.Click
        'encrypt web.config
        If Not _IsAdmin Then
            Exit Sub
        End If
        EncryptAppSettings()
    End Sub

    ''' <summary>
    ''' Decrypting has the same admin gate as encrypting.
    ''' </summary>
    Protected Sub btnDecryptSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDecryptSettings.Click
        'decrypt web.config
        If Not _IsAdmin Then
            Exit Sub
        End If
        DecryptAppSettings()
    End Sub

    ''' <summary>
    ''' While unchecked, the OCR password box and the force checkbox stay disabled. The guard skips
    ''' this while ReadWebConfig has _LoadingFlag raised.
    ''' </summary>
    Protected Sub chkOCR_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkOCR.CheckedChanged

        If Not _LoadingFlag Then
            Me.txtOCRPassword.Enabled = Me.chkOCR.Checked
            Me.chkOCRForce.Enabled = Me.chkOCR.Checked
        End If
    End Sub

    ''' <summary>
    ''' Reads through ConfigurationManager.AppSettings rather than opening the file. Boolean.Parse
    ''' throws ArgumentNullException when the key is missing and FormatException for any value other
    ''' than True or False.
    ''' </summary>
    Protected Function OCREnabled() As Boolean

        Return Boolean.Parse(System.Configuration.ConfigurationManager.AppSettings("OneClickReset"))

    End Function
#End Region

End Class
