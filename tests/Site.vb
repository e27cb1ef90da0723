Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Starts the site once for all tests with the README's start command, on its own port, and stops it
''' at the end.
''' </summary>
Public Class SiteFixture
    Implements IDisposable

    Public Const Port As Integer = 8089
    Public Shared ReadOnly BaseUri As New Uri("http://127.0.0.1:" & Port & "/")
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(SiteFixture).Assembly.Location), "..", ".."))
    Public Shared ReadOnly RunFolder As String = Path.Combine(Root, ".run", "tests")
    Public Shared ReadOnly SiteFolder As String = Path.Combine(Root, "004_part", "src")

    Public Sub New()
        If Directory.Exists(RunFolder) Then Directory.Delete(RunFolder, True)
        Dim output As String = RunStart("")
        If Not output.Contains("http://127.0.0.1:" & Port) Then Throw New InvalidOperationException(output)
    End Sub

    Public Shared Function RunStart(ByVal arguments As String) As String
        Dim info As New ProcessStartInfo("bash", Path.Combine(Root, "start.sh") & " " & arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        info.EnvironmentVariables("SECURITY_PORT") = Port.ToString()
        info.EnvironmentVariables("SECURITY_RUN") = RunFolder
        Using process As Process = Process.Start(info)
            Dim output As String = process.StandardOutput.ReadToEnd() & process.StandardError.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        RunStart("stop")
    End Sub
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class
