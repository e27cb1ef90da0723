' Builds the shared page frame: it shows the signed-in user or Guest, and gates every content page
' behind a license check run on each load. When no serial number is configured, an encrypted trial
' counter kept in the local machine registry decides access and days left. Otherwise the
' configured serial must pass the crypto engine's key check. The home and logout actions both
' clear the session's DefaultError entry.
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Configuration
Imports CryptoEngine
Imports Microsoft.Win32

Public Class MasterPage
    Inherits System.Web.UI.MasterPage

    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDemo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblUser As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LoginStatus1 As Global.System.Web.UI.WebControls.LoginStatus
    Protected WithEvents ImageButton1 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents ContentPlaceHolder1 As Global.System.Web.UI.WebControls.ContentPlaceHolder
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim sRemainingDays As String
        Me.Session("HomeButtonID") = ImageButton1.ID
        lblVersion.Text = "1.5"
        Try
            ' Membership.GetUser returns Nothing when nobody is signed in, and the resulting
            ' exception is caught below, so anonymous visitors also end up as Guest.
            If Membership.GetUser.UserName <> "" Then
                lblUser.Text = Membership.GetUser.UserName
            Else
                lblUser.Text = "Guest"
            End If
        Catch ex As Exception
            Tracing.WriteLog(ex)
            lblUser.Text = "Guest"
        End Try


        sRemainingDays = ""
        ' An empty serial number switches to the 30-day trial; any configured value is checked by
        ' the engine instead, with no fallback to the trial.
        If ConfigurationManager.AppSettings("SerialNumber").Length = 0 Then
            If ValidateEvaluation(30, sRemainingDays) = False Then
                ' Hiding the placeholder suppresses the content page's output while the master
                ' layout and error label still render; the early return skips the reset at the
                ' end.
                ContentPlaceHolder1.Visible = False
                lblError.Text = "Your evaluation period has expired!"

                Return
            Else
                lblDemo.Text = "Evaluation version(Days left " + sRemainingDays + ")"
            End If
        Else
            Dim engine As CryptoEngine.CryptoEngine.Engine
            engine = New CryptoEngine.CryptoEngine.Engine
            Dim sKey As String
            sKey = ConfigurationManager.AppSettings("SerialNumber")
            If engine.ValidateKey(sKey) = False Then
                ContentPlaceHolder1.Visible = False
                lblError.Text = "Invalid Serial Number"

                Return
            End If
        End If
        ' Reached only when the trial or serial check passes, so any earlier failure state is
        ' cleared.
        lblError.Text = ""
        ContentPlaceHolder1.Visible = True
    End Sub

    Protected Sub ImageButton1_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ImageButton1.Click
        Me.Session("DefaultError") = ""
        ' Passing False lets the current request finish instead of aborting the thread.
        Response.Redirect("~/Default.aspx", False)
    End Sub

    ''' <summary>
    ''' Trial state is one registry value holding encrypted text of the form date||count, where
    ''' count is the number of distinct days of use. Returns True while count is at most NumOfDays
    ''' and fills RemainingDays. On first run it creates the key, stores today with count 1 and
    ''' returns True, leaving RemainingDays untouched.
    ''' </summary>
    Private Function ValidateEvaluation(ByVal NumOfDays As Integer, ByRef RemainingDays As String) As Boolean
        Dim engine As CryptoEngine.CryptoEngine.Engine
        engine = New CryptoEngine.CryptoEngine.Engine

        Dim sData As String
        sData = ""
        Dim sKeyData As String
        sKeyData = ""
        Dim skey As RegistryKey
        Try

            ' Opened writable because the value is rewritten when the day changes; a missing key
            ' means first run.
            skey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\ADSDATA", True)
            If skey Is Nothing Then
                skey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft", True)
                skey.CreateSubKey("ADSDATA")


                skey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\ADSDATA", True)
                sData = engine.EncryptData(DateTime.Today.ToString("dd-MMM-yyyy") & "||" & 1)


                skey.SetValue("RootData", sData)
                skey.Close()
                Return True

            End If

            ' A key without RootData skips both branches, and the function ends with Visual
            ' Basic's default False.
            sKeyData = CType(skey.GetValue("RootData"), String)
            If sKeyData Is Nothing Then

            Else
                sData = engine.DecryptData(sKeyData)
                If sData.Length > 0 Then
                    Dim sFirstDate As String = ""
                    Dim iNumOfDays As Integer = 0
                    ' Splitting on single bars yields the date, an empty entry, then the count, so
                    ' the count is read from the last element.
                    Dim parts As String() = sData.Split("|"c)
                    sFirstDate = parts(0)
                    iNumOfDays = Integer.Parse(parts(parts.Length - 1))
                    ' Example with NumOfDays 30: a stored count of 30 passes with RemainingDays 0;
                    ' on the next new day it is rewritten as 31, and the following load returns
                    ' False.
                    If iNumOfDays > NumOfDays Then
                        Return False
                    Else
                        RemainingDays = (NumOfDays - iNumOfDays).ToString
                    End If
                    ' The count advances once per calendar day, not per request, and the days left
                    ' shown reflect the count before this increment.
                    If DateTime.Parse(sFirstDate) <> DateTime.Today Then

                        'write      
                        sData = engine.EncryptData(DateTime.Today.ToString("dd-MMM-yyyy") & "||" & (iNumOfDays + 1))


                        skey.SetValue("RootData", sData)
                    End If
                    skey.Close()
                    Return True
                End If
                skey.Close()
                Return False
            End If
        Catch ex As Exception
            ' Any failure in registry access, decryption or parsing denies access.
            Tracing.WriteLog(ex)
            Return False
        End Try


    End Function

    Protected Sub LoginStatus1_LoggingOut(ByVal sender As Object, ByVal e As LoginCancelEventArgs) Handles LoginStatus1.LoggingOut
        ' Same reset as the home button, so a stale error message is not carried past logout.
        Me.Session("DefaultError") = ""
    End Sub
End Class
