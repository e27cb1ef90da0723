' Does the Windows installer's part for the CustomAction assembly and no more: loads it, gives
' Installer1 an install context with the installer's parameters, and runs Install and Commit.
'   mono InstallCustomAction.exe APPPOOL=SecurityPool TARGETVDIR=Security COMMONVDIR=Security TARGETSITE=/LM/W3SVC/1
Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection

Public Module Program

    Public Function Main(ByVal args() As String) As Integer
        Try
            Run(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CustomAction.dll"), args)
            Console.WriteLine("Install and Commit done.")
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Return 1
        End Try
    End Function

    ''' <summary>Runs Install and Commit of CustomAction.Installer1 with parameters given as NAME=value.</summary>
    Public Sub Run(ByVal assemblyFile As String, ByVal parameters() As String)
        Dim installer As Installer = CType(Assembly.LoadFrom(assemblyFile).CreateInstance("CustomAction.Installer1"), Installer)
        installer.Context = New InstallContext(Nothing, parameters.Select(Function(parameter) "/" & parameter).ToArray())
        Dim state As New Hashtable()
        installer.Install(state)
        installer.Commit(state)
    End Sub

End Module
