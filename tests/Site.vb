Imports System.IO

''' <summary>
''' Starts the site once for all tests with the README's start command, on its own port, and stops it
''' at the end.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    ''' <summary>
    ''' Fixed port handed to start.sh through SECURITY_PORT; BaseUri and the startup check in New
    ''' both build on it.
    ''' </summary>
    Public Const Port As Integer = 8089
    Public Shared ReadOnly BaseUri As New Uri("http://127.0.0.1:" & Port & "/")
    ''' <summary>
    ''' Root is two folders above the directory of the test assembly, and every other path here is
    ''' built from it.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(SiteFixture).Assembly.Location), "..", ".."))
    Public Shared ReadOnly RunFolder As String = Path.Combine(Root, ".run", "tests")
    Public Shared ReadOnly SiteFolder As String = Path.Combine(Root, "App")

    Public Sub New()
        ' Removing the run folder drops any state a previous run left there before the site is
        ' started.
        If Directory.Exists(RunFolder) Then Directory.Delete(RunFolder, True)
        Dim output As String = RunStart("")
        ' start.sh is expected to print the site's address once it is up; any other output becomes
        ' the exception message.
        If Not output.Contains("http://127.0.0.1:" & Port) Then Throw New InvalidOperationException(output)
    End Sub

    Public Shared Function RunStart(ByVal arguments As String) As String
        Dim info As New ProcessStartInfo("bash", Path.Combine(Root, "start.sh") & " " & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        ' The port and run folder reach the script as environment variables.
        info.EnvironmentVariables("SECURITY_PORT") = Port.ToString()
        info.EnvironmentVariables("SECURITY_RUN") = RunFolder
        Using process As Process = Process.Start(info)
            ' Standard output and then standard error are read to the end and returned joined, so
            ' callers see messages from either.
            Dim output As String = process.StandardOutput.ReadToEnd() & process.StandardError.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The stop argument shuts the site down once the whole collection has finished.
        RunStart("stop")
    End Sub

    Public Shared ReadOnly DirectoryCopy As String = Path.Combine(RunFolder, "directory.ldif")
    Public Shared ReadOnly WebConfig As String = Path.Combine(SiteFolder, "web.config")
    Public Shared ReadOnly ActionLog As String = Path.Combine(SiteFolder, "\application.log")
    Public Shared ReadOnly PolicyFile As String = Path.Combine(SiteFolder, "App_Data", "domainpolicy.xml")

    ''' <summary>Runs the action on the site started with web.config changed by edit, then restores both.</summary>
    Public Shared Sub WithWebConfig(ByVal edit As Func(Of String, String), ByVal action As Action)
        Dim original As String = File.ReadAllText(WebConfig)
        Try
            ' The site is restarted after writing so it runs on the edited file; the Finally block
            ' restores the original text and restarts again even when action throws, so later
            ' tests see the unchanged config.
            File.WriteAllText(WebConfig, edit(original))
            RunStart("")
            action()
        Finally
            File.WriteAllText(WebConfig, original)
            RunStart("")
        End Try
    End Sub

    Public Shared Function SetAppSetting(ByVal config As String, ByVal key As String, ByVal value As String) As String
        ' Group 1 keeps everything up to the opening quote of the value, and the old value up to
        ' the next quote is replaced: with key OneClickReset, value="True" becomes value="False".
        ' Every matching element is changed, and a missing key leaves the text as it was.
        Return Regex.Replace(config, "(<add key=""" & Regex.Escape(key) & """ value="")[^""]*", "${1}" & value)
    End Function

    ''' <summary>An attribute of an account as the directory copy holds it now.</summary>
    Public Shared Function DirectoryValue(ByVal account As String, ByVal attribute As String) As String
        ' The directory copy is split into entries at blank lines made of two line feeds; the
        ' first entry with a matching sAMAccountName line supplies the value.
        For Each block As String In File.ReadAllText(DirectoryCopy).Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If Regex.IsMatch(block, "^sAMAccountName: " & account & "$", RegexOptions.Multiline) Then
                ' If that entry lacks the attribute the failed match yields an empty string, while
                ' an unknown account falls through to Nothing.
                Return Regex.Match(block, "^" & attribute & ": (.*)$", RegexOptions.Multiline).Groups(1).Value.Trim()
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>Writes App_Data/domainpolicy.xml and .xsd as the Permissions page does: pairs of entity and permission.</summary>
    Public Shared Sub WritePolicy(ByVal ParamArray pairs() As String)
        Dim table As New DataTable("domainpolicy")
        table.Columns.Add("EntityName")
        table.Columns.Add("Permission")
        ' Arguments are read two at a time as entity then permission; an odd count makes pairs(i +
        ' 1) throw.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            table.Rows.Add(pairs(i), pairs(i + 1))
        Next
        table.WriteXml(PolicyFile)
        table.WriteXmlSchema(Path.ChangeExtension(PolicyFile, ".xsd"))
    End Sub

    Public Shared Function LogLines() As String()
        ' A missing log reads as no lines, which tests save and later write back as an empty file.
        Return If(File.Exists(ActionLog), File.ReadAllLines(ActionLog), New String() {})
    End Function
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>Each test starts on the seed directory and without a permissions file.</summary>
<Collection("Site")>
Public MustInherit Class SiteTest
    Protected Sub New()
        ' xUnit builds a new test class instance for each test, so every test starts from the seed
        ' directory copy, overwritten in place.
        File.Copy(Path.Combine(SiteFixture.Root, "stubs", "DirectoryServices", "seed.ldif"), SiteFixture.DirectoryCopy, True)
        ' File.Delete does not fail when the file is absent, so a test that wrote no policy leaves
        ' nothing to clean.
        File.Delete(SiteFixture.PolicyFile)
        File.Delete(Path.ChangeExtension(SiteFixture.PolicyFile, ".xsd"))
    End Sub

    Protected Shared Function SignedIn(ByVal user As String, ByVal password As String) As Browser
        Dim browser As New Browser()
        browser.SignIn(user, password)
        Return browser
    End Function

    Protected Shared Function Administrator() As Browser
        Return SignedIn("administrator", "Adm1n#Pass")
    End Function

    Protected Shared Function HelpDesk() As Browser
        Return SignedIn("helpdesk", "Help#Desk1")
    End Function

    ''' <summary>The help desk, not following redirects, holding the page that another browser has open.</summary>
    Protected Shared Function HelpDeskOn(ByVal page As Browser) As Browser
        Dim browser As New Browser(False)
        browser.SignIn("helpdesk", "Help#Desk1")
        ' Copying the administrator's page and URL lets the next PostBack submit that page's form
        ' under the help desk's session.
        browser.Html = page.Html
        browser.Url = page.Url
        Return browser
    End Function

    ''' <summary>Whether the page renders the control enabled (WebForms marks a disabled one with aspNetDisabled).</summary>
    Protected Shared Function IsEnabled(ByVal browser As Browser, ByVal control As String) As Boolean
        ' A missing class attribute also counts as enabled.
        Return browser.TagAttribute(control, "class") <> "aspNetDisabled"
    End Function
End Class
