Imports System.IO
Imports System.Reflection

''' <summary>The installer custom action on the IIS stand-in's metabase, run as the example runs it.</summary>
Public Class InstallerTests
    ''' <summary>
    ''' Each test gets its own copy of the metabase file; xUnit builds a new instance per test, and
    ''' the constructor overwrites the copy from the stubs folder.
    ''' </summary>
    Private ReadOnly _metabase As String = Path.Combine(SiteFixture.Root, ".run", "installer", "metabase.ldif")
    ''' <summary>
    ''' Name=value pairs passed to the custom action; MissingAppPoolFailsCommit skips the first one
    ''' so that APPPOOL is left out.
    ''' </summary>
    Private Shared ReadOnly Parameters As String() = {"APPPOOL=SecurityPool", "TARGETVDIR=Security", "COMMONVDIR=Security", "TARGETSITE=/LM/W3SVC/1"}

    Public Sub New()
        Directory.CreateDirectory(Path.GetDirectoryName(_metabase))
        File.Copy(Path.Combine(SiteFixture.Root, "stubs", "Microsoft.Web.Administration", "metabase.ldif"), _metabase, True)
        ' The copy's path is published through SECURITY_METABASE in the constructor, before any
        ' test runs a commit.
        Environment.SetEnvironmentVariable("SECURITY_METABASE", _metabase)
    End Sub

    ''' <summary>
    ''' Finds the block whose dn line equals key, up to the next blank line or the end of the file,
    ''' and returns the value of the first matching name line in it; a missing block or attribute
    ''' yields an empty string.
    ''' </summary>
    Private Function Value(ByVal key As String, ByVal name As String) As String
        Dim block As Match = Regex.Match(File.ReadAllText(_metabase), "^dn: " & Regex.Escape(key) & "\n(.*?)(?:\n\n|\z)", RegexOptions.Multiline Or RegexOptions.Singleline)
        Return Regex.Match(block.Groups(1).Value, "^" & name & ": (.*)$", RegexOptions.Multiline).Groups(1).Value
    End Function

    Private Shared Sub Commit(ByVal parameters As String())
        InstallCustomAction.Program.Run(Path.Combine(SiteFixture.Root, "tests", "bin", "CustomAction.dll"), parameters)
    End Sub

    <Fact>
    Public Sub CommitCreatesPoolAndAssignsIt()
        Commit(Parameters)
        Dim pool As String = "W3SVC/AppPools/SecurityPool"
        Assert.Equal({"LocalSystem", "v2.0", "Classic", "1000", "00:20:00", "1.05:00:00"},
            {"identityType", "managedRuntimeVersion", "managedPipelineMode", "queueLength", "idleTimeout", "periodicRestartTime"}.Select(Function(name) Value(pool, name)))
        Assert.Equal("SecurityPool", Value("W3SVC/1/Root/Security", "AppPoolId"))
        ' Pointing the vdir back at DefaultAppPool and committing again checks that a second run,
        ' with the pool already present, still reassigns it.
        File.WriteAllText(_metabase, File.ReadAllText(_metabase).Replace("AppPoolId: SecurityPool", "AppPoolId: DefaultAppPool"))
        Commit(Parameters)
        Assert.Equal("SecurityPool", Value("W3SVC/1/Root/Security", "AppPoolId"))
    End Sub

    <Fact>
    Public Sub MetabaseFallbackCreatesPool()
        ' CreateAppPool is called directly, and its results are read from the metabase block for
        ' the new pool.
        CustomAction.Installer1.CreateAppPool("localhost", "FallbackPool", "", "", False)
        Assert.Equal({"IIsApplicationPool", "0", "TRUE", "0"},
            {"KeyType", "AppPoolIdentityType", "AppPoolAutoStart", "PeriodicRestartTime"}.Select(Function(name) Value("W3SVC/AppPools/FallbackPool", name)))
        ' Repeating the call with True as the last argument must fail, and the failure arrives
        ' wrapped in TargetInvocationException, as reflection-invoked calls raise it.
        Assert.Throws(Of TargetInvocationException)(Sub() CustomAction.Installer1.CreateAppPool("localhost", "FallbackPool", "", "", True))
    End Sub

    <Fact>
    Public Sub MissingAppPoolFailsCommit()
        ' Without APPPOOL the commit throws NullReferenceException, and the vdir still holds
        ' DefaultAppPool, so nothing was reassigned before the failure.
        Assert.Throws(Of NullReferenceException)(Sub() Commit(Parameters.Skip(1).ToArray()))
        Assert.Equal("DefaultAppPool", Value("W3SVC/1/Root/Security", "AppPoolId"))
    End Sub

End Class
