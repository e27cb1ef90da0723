' Logs exception text to a trace file and reads a trace on/off switch, both from the web
' application's root configuration appSettings. WriteLog appends to trace.txt in the "Tracing
' Path" folder, and EnableTrace parses the "Tracing" key; both swallow every error.
Imports System.Text
Imports System.Web.HttpContext
Imports System.IO
Imports System.Web.Configuration

Public Class Tracing


    Public Shared Sub WriteLog(ByVal ex As Exception)
        Try
            Dim webConfig As System.Configuration.Configuration

            webConfig = WebConfigurationManager.OpenWebConfiguration("~")

            Dim data As String = webConfig.AppSettings.Settings("Tracing Path").Value

            ' A missing key makes Settings return Nothing, so reading Value throws and the empty
            ' Catch drops the entry.
            If data = "" Then
                data = My.Computer.FileSystem.SpecialDirectories.Temp
            End If
            ' The True argument appends, so each call adds one "timestamp - exception" line.
            My.Computer.FileSystem.WriteAllBytes(data & "\trace.txt", Encoding.Default.GetBytes(Now.ToString & " - " & ex.ToString() & vbCrLf), True)

        Catch
        End Try


    End Sub

    Public Shared Function EnableTrace() As Boolean
        Try

            Dim webConfig As System.Configuration.Configuration

            webConfig = WebConfigurationManager.OpenWebConfiguration("~")



            Dim data As String = webConfig.AppSettings.Settings("Tracing").Value
            If data = "" Then
                Return False
            End If
            ' Boolean.Parse ignores case; values like "yes" or "1" throw and give False.
            Try
                Return Boolean.Parse(data)
            Catch ex As Exception
                Return False
            End Try
        Catch
            Return False
        End Try

    End Function


End Class


''' <summary>
''' Values are distinct bits, so they combine as a mask, for example 1 Or 16 = 17.
''' </summary>
Public Enum PasswordProperties
    DOMAIN_PASSWORD_COMPLEX = 1
    DOMAIN_PASSWORD_NO_ANON_CHANGE = 2
    DOMAIN_PASSWORD_NO_CLEAR_CHANGE = 4
    DOMAIN_LOCKOUT_ADMINS = 8
    DOMAIN_PASSWORD_STORE_CLEARTEXT = 16
    DOMAIN_REFUSE_PASSWORD_CHANGE = 32
End Enum
