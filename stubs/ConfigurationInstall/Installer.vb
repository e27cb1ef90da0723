' Stand-in for the installer base classes of System.Configuration.Install: Mono's Installer.Commit
' does nothing, so a custom action's OnCommitted never runs under it. Only what the project calls.
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace System.Configuration.Install

    ''' <summary>The installer's parameters, from a command line of /NAME=value arguments.</summary>
    Public Class InstallContext
        Public ReadOnly Property Parameters As New StringDictionary

        Public Sub New(ByVal logFilePath As String, ByVal commandLine() As String)
            For Each argument As String In commandLine
                Dim text As String = argument.TrimStart("/"c, "-"c)
                Dim equals As Integer = text.IndexOf("="c)
                If equals < 0 Then
                    Parameters(text) = ""
                Else
                    Parameters(text.Substring(0, equals)) = text.Substring(equals + 1)
                End If
            Next
        End Sub
    End Class

    ''' <summary>An installer: Commit raises OnCommitted, as the Windows installer's host expects.</summary>
    Public Class Installer
        Inherits Component

        Public Property Context As InstallContext

        Public Overridable Sub Install(ByVal stateSaver As IDictionary)
            If stateSaver Is Nothing Then Throw New ArgumentException("The saved state dictionary is null.", "stateSaver")
        End Sub

        Public Overridable Sub Commit(ByVal savedState As IDictionary)
            If savedState Is Nothing Then Throw New ArgumentException("The saved state dictionary is null.", "savedState")
            OnCommitted(savedState)
        End Sub

        Protected Overridable Sub OnCommitted(ByVal savedState As IDictionary)
        End Sub
    End Class

End Namespace
