Imports System.Runtime.InteropServices
Imports System.Security.Principal

''' <summary>
''' Runs code under a Windows account through LogonUser. A logon that cannot be made is traced,
''' and the caller goes on under its own identity.
''' </summary>
Public Class Impersonator
    Private Const LOGON32_LOGON_INTERACTIVE As Integer = 2
    Private Const LOGON32_PROVIDER_DEFAULT As Integer = 0

    Private ReadOnly _userName As String
    Private ReadOnly _domain As String
    Private ReadOnly _password As String
    ''' <summary>
    ''' Only a successful Impersonate sets this, and Undo clears it, so Undo after a failed logon,
    ''' or a second Undo, does nothing.
    ''' </summary>
    Private _context As WindowsImpersonationContext

    <DllImport("advapi32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function LogonUser(ByVal userName As String, ByVal domain As String, ByVal password As String, ByVal logonType As Integer, ByVal logonProvider As Integer, ByRef token As IntPtr) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function

    Public Sub New(ByVal userName As String, ByVal domain As String, ByVal password As String)
        _userName = userName
        _domain = domain
        _password = password
    End Sub

    Public Sub Impersonate()
        Dim token As IntPtr = IntPtr.Zero
        Try
            ' Uses an interactive logon with the default provider. On failure, the Win32 error
            ' code becomes a Win32Exception, so it reaches the Catch below with its message.
            If Not LogonUser(_userName, _domain, _password, LOGON32_LOGON_INTERACTIVE, LOGON32_PROVIDER_DEFAULT, token) Then
                Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
            End If
            ' From here the current thread runs as the account until Undo restores the previous
            ' identity.
            _context = WindowsIdentity.Impersonate(token)
        Catch ex As Exception
            ' Every failure is traced and swallowed, and nothing tells the caller, which goes on
            ' under its own identity.
            Tracing.WriteLog(ex)
        Finally
            ' Once LogonUser has filled the handle, it is closed on every path, success or not.
            If token <> IntPtr.Zero Then CloseHandle(token)
        End Try
    End Sub

    Public Sub Undo()
        If _context IsNot Nothing Then
            _context.Undo()
            _context = Nothing
        End If
    End Sub
End Class
