' Stand-in for Active Directory (and for the IIS metabase that IIS:// paths name): objects kept in
' an LDIF file. The directory is the copy named by the environment variable SECURITY_DIRECTORY
' (start.sh makes it from seed.ldif beside this file), the metabase the copy named by
' SECURITY_METABASE. Every call reads the file again when it has changed, and every change
' writes it back, so other requests and processes see it.
Imports System.IO
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Namespace System.DirectoryServices

    ''' <summary>One object of the directory: its distinguished name and its attributes as text.</summary>
    Friend Class DirectoryObject
        Public Dn As String
        Public ReadOnly Attributes As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        Public Function Values(ByVal name As String) As List(Of String)
            If String.Equals(name, "distinguishedName", StringComparison.OrdinalIgnoreCase) Then Return New List(Of String) From {Dn}
            Dim found As List(Of String) = Nothing
            If Attributes.TryGetValue(name, found) Then Return found
            Return New List(Of String)
        End Function

        Public Function First(ByVal name As String) As String
            Dim found As List(Of String) = Values(name)
            Return If(found.Count > 0, found(0), Nothing)
        End Function

        Public Function Number(ByVal name As String) As Long
            Dim text As String = First(name)
            Return If(text Is Nothing, 0L, Long.Parse(text, CultureInfo.InvariantCulture))
        End Function

        Public Function IsClass(ByVal name As String) As Boolean
            Return Values("objectClass").Exists(Function(v) String.Equals(v, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Friend NotInheritable Class DirectoryStore
        Public Const UF_ACCOUNTDISABLE As Integer = &H2
        Public Const UF_LOCKOUT As Integer = &H10
        Public Const UF_PASSWORD_EXPIRED As Integer = &H800000
        Public Const PasswordAttribute As String = "unicodePwd"
        Public Const ResultantPSO As String = "msDS-ResultantPSO"

        Private Shared ReadOnly LargeIntegers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "accountExpires", "badPasswordTime", "lastLogon", "lockoutTime", "pwdLastSet", "lockoutDuration",
            "lockOutObservationWindow", "maxPwdAge", "minPwdAge", "msDS-LockoutDuration", "msDS-LockoutObservationWindow",
            "msDS-MaximumPasswordAge", "msDS-MinimumPasswordAge"}
        Private Shared ReadOnly Integers As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "userAccountControl", "minPwdLength", "pwdHistoryLength", "pwdProperties", "lockoutThreshold", "badPwdCount",
            "msDS-MinimumPasswordLength", "msDS-PasswordHistoryLength", "msDS-LockoutThreshold", "msDS-PasswordSettingsPrecedence"}
        Private Shared ReadOnly Booleans As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "msDS-PasswordComplexityEnabled", "msDS-PasswordReversibleEncryptionEnabled"}

        Private Shared ReadOnly SyncRoot As New Object
        Private Shared _cache As New Dictionary(Of String, Tuple(Of DateTime, List(Of DirectoryObject)))

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DirectoryFile() As String
            Get
                Dim file As String = Environment.GetEnvironmentVariable("SECURITY_DIRECTORY")
                If String.IsNullOrEmpty(file) Then Throw New COMException("The server is not operational. (SECURITY_DIRECTORY names no directory file)", &H8007203A)
                Return file
            End Get
        End Property

        ''' <summary>The IIS metabase that IIS:// paths name: the copy named by SECURITY_METABASE.</summary>
        Public Shared ReadOnly Property MetabaseFile() As String
            Get
                Dim file As String = Environment.GetEnvironmentVariable("SECURITY_METABASE")
                If String.IsNullOrEmpty(file) Then Throw New COMException("The system cannot find the path specified. (SECURITY_METABASE names no metabase file)", &H80070003)
                Return file
            End Get
        End Property

        ''' <summary>Runs the action on the file's objects under a lock; the objects are written back when it returns True.</summary>
        Public Shared Function Use(Of T)(ByVal file As String, ByVal action As Func(Of List(Of DirectoryObject), Tuple(Of Boolean, T))) As T
            SyncLock SyncRoot
                Dim objects As List(Of DirectoryObject) = Load(file)
                Dim result As Tuple(Of Boolean, T) = action(objects)
                If result.Item1 Then Save(file, objects)
                Return result.Item2
            End SyncLock
        End Function

        Public Shared Function Read(Of T)(ByVal file As String, ByVal action As Func(Of List(Of DirectoryObject), T)) As T
            Return Use(file, Function(objects) Tuple.Create(False, action(objects)))
        End Function

        Private Shared Function Load(ByVal file As String) As List(Of DirectoryObject)
            Dim stamp As DateTime = IO.File.GetLastWriteTimeUtc(file)
            Dim cached As Tuple(Of DateTime, List(Of DirectoryObject)) = Nothing
            If _cache.TryGetValue(file, cached) AndAlso cached.Item1 = stamp Then Return cached.Item2
            Dim objects As New List(Of DirectoryObject)
            Dim current As DirectoryObject = Nothing
            For Each line As String In IO.File.ReadAllLines(file)
                If line.Trim().Length = 0 Then
                    current = Nothing
                    Continue For
                End If
                If line.StartsWith("#") Then Continue For
                Dim colon As Integer = line.IndexOf(":"c)
                Dim name As String = line.Substring(0, colon)
                Dim value As String = line.Substring(colon + 1).Trim()
                If name.Equals("dn", StringComparison.OrdinalIgnoreCase) Then
                    current = New DirectoryObject With {.Dn = value}
                    objects.Add(current)
                Else
                    If Not current.Attributes.ContainsKey(name) Then current.Attributes(name) = New List(Of String)
                    current.Attributes(name).Add(value)
                End If
            Next
            _cache(file) = Tuple.Create(stamp, objects)
            Return objects
        End Function

        Private Shared Sub Save(ByVal file As String, ByVal objects As List(Of DirectoryObject))
            Dim text As New StringBuilder
            For Each item As DirectoryObject In objects
                text.Append("dn: ").AppendLine(item.Dn)
                For Each pair As KeyValuePair(Of String, List(Of String)) In item.Attributes
                    For Each value As String In pair.Value
                        text.Append(pair.Key).Append(": ").AppendLine(value)
                    Next
                Next
                text.AppendLine()
            Next
            Dim temporary As String = file & ".tmp"
            IO.File.WriteAllText(temporary, text.ToString())
            IO.File.Copy(temporary, file, True)
            IO.File.Delete(temporary)
            _cache.Remove(file)
        End Sub

        Public Shared Function Find(ByVal objects As List(Of DirectoryObject), ByVal dn As String) As DirectoryObject
            Return objects.Find(Function(o) String.Equals(o.Dn, dn, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The parent's name: everything after the first comma that no backslash escapes.</summary>
        Public Shared Function ParentDn(ByVal dn As String) As String
            For i As Integer = 0 To dn.Length - 1
                If dn(i) = "\"c Then
                    i += 1
                ElseIf dn(i) = ","c Then
                    Return dn.Substring(i + 1).Trim()
                End If
            Next
            Return ""
        End Function

        Public Shared Function InScope(ByVal dn As String, ByVal root As String, ByVal scope As SearchScope) As Boolean
            Select Case scope
                Case SearchScope.Base
                    Return String.Equals(dn, root, StringComparison.OrdinalIgnoreCase)
                Case SearchScope.OneLevel
                    Return String.Equals(ParentDn(dn), root, StringComparison.OrdinalIgnoreCase)
                Case Else
                    Return root.Length = 0 OrElse String.Equals(dn, root, StringComparison.OrdinalIgnoreCase) OrElse dn.EndsWith("," & root, StringComparison.OrdinalIgnoreCase)
            End Select
        End Function

        ''' <summary>A value as ADSI gives it: large integers as Long (or as an object with HighPart and LowPart), integers, booleans, text.</summary>
        Public Shared Function Typed(ByVal name As String, ByVal text As String, ByVal largeAsObject As Boolean) As Object
            If LargeIntegers.Contains(name) Then
                Dim value As Long = Long.Parse(text, CultureInfo.InvariantCulture)
                If largeAsObject Then Return New LargeInteger(value)
                Return value
            End If
            If Integers.Contains(name) Then Return Integer.Parse(text, CultureInfo.InvariantCulture)
            If Booleans.Contains(name) Then Return Boolean.Parse(text)
            Return text
        End Function

        Public Shared Function ToText(ByVal value As Object) As String
            If TypeOf value Is Boolean Then Return If(CBool(value), "TRUE", "FALSE")
            If TypeOf value Is LargeInteger Then Return CType(value, LargeInteger).Value.ToString(CultureInfo.InvariantCulture)
            If TypeOf value Is [Enum] Then Return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture)
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function

        Public Shared Function HashPassword(ByVal password As String) As String
            Using sha As SHA256 = SHA256.Create()
                Return "{SHA256}" & Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(password)))
            End Using
        End Function

        ''' <summary>The user named as sAMAccountName, DOMAIN\name, name@domain or distinguished name.</summary>
        Public Shared Function FindAccount(ByVal objects As List(Of DirectoryObject), ByVal account As String) As DirectoryObject
            Dim name As String = account
            If name.Contains("\") Then name = name.Substring(name.LastIndexOf("\"c) + 1)
            Return objects.Find(Function(o) o.IsClass("user") AndAlso (String.Equals(o.Dn, account, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(o.First("sAMAccountName"), name, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(o.First("userPrincipalName"), name, StringComparison.OrdinalIgnoreCase) OrElse
                (name.Contains("@") AndAlso String.Equals(o.First("sAMAccountName"), name.Substring(0, name.IndexOf("@"c)), StringComparison.OrdinalIgnoreCase))))
        End Function

        Public Shared Function CheckPassword(ByVal account As DirectoryObject, ByVal password As String) As Boolean
            ' The stub keeps "{SHA256}" and a Base64 SHA-256 hash of the UTF-8 password in
            ' unicodePwd, unlike AD, which never returns unicodePwd on a read and takes a new
            ' password as a quoted UTF-16 string.
            Return account IsNot Nothing AndAlso password IsNot Nothing AndAlso account.First(PasswordAttribute) = HashPassword(password)
        End Function

        ''' <summary>A bind with a wrong account or password fails as ADSI does.</summary>
        Public Shared Sub Authenticate(ByVal objects As List(Of DirectoryObject), ByVal account As String, ByVal password As String)
            If String.IsNullOrEmpty(account) Then Return
            If Not CheckPassword(FindAccount(objects, account), password) Then
                Throw New COMException("Logon failure: unknown user name or bad password." & vbCrLf, &H8007052E)
            End If
        End Sub

        Public Shared Function DomainOf(ByVal objects As List(Of DirectoryObject), ByVal item As DirectoryObject) As DirectoryObject
            Dim dn As String = item.Dn
            Do While dn.Length > 0
                Dim found As DirectoryObject = Find(objects, dn)
                If found IsNot Nothing AndAlso found.IsClass("domainDNS") Then Return found
                dn = ParentDn(dn)
            Loop
            Return Nothing
        End Function

        ''' <summary>The password settings object of lowest precedence that applies to the user or to one of its groups.</summary>
        Public Shared Function GetResultantPSO(ByVal objects As List(Of DirectoryObject), ByVal user As DirectoryObject) As DirectoryObject
            If Not user.IsClass("user") Then Return Nothing
            Dim names As New List(Of String)(user.Values("memberOf"))
            names.Add(user.Dn)
            Dim best As DirectoryObject = Nothing
            For Each pso As DirectoryObject In objects.FindAll(Function(o) o.IsClass("msDS-PasswordSettings"))
                If pso.Values("msDS-PSOAppliesTo").Exists(Function(a) names.Exists(Function(n) String.Equals(n, a, StringComparison.OrdinalIgnoreCase))) Then
                    ' PSOs are ranked by precedence alone, and on a tie the first one found wins;
                    ' AD instead prefers a PSO linked to the user itself over any that is linked
                    ' to its groups, and breaks ties by the lowest objectGUID.
                    If best Is Nothing OrElse pso.Number("msDS-PasswordSettingsPrecedence") < best.Number("msDS-PasswordSettingsPrecedence") Then best = pso
                End If
            Next
            Return best
        End Function

        ''' <summary>How long a lockout lasts for the user: its PSO's, else its domain's; zero means until unlocked.</summary>
        Public Shared Function LockoutDuration(ByVal objects As List(Of DirectoryObject), ByVal user As DirectoryObject) As Long
            Dim pso As DirectoryObject = GetResultantPSO(objects, user)
            If pso IsNot Nothing Then Return Math.Abs(pso.Number("msDS-LockoutDuration"))
            Dim domain As DirectoryObject = DomainOf(objects, user)
            Return If(domain Is Nothing, 0L, Math.Abs(domain.Number("lockoutDuration")))
        End Function

        Public Shared Function IsLocked(ByVal objects As List(Of DirectoryObject), ByVal user As DirectoryObject) As Boolean
            If (user.Number("userAccountControl") And UF_LOCKOUT) <> 0 Then Return True
            Dim lockoutTime As Long = user.Number("lockoutTime")
            If lockoutTime = 0 Then Return False
            Dim duration As Long = LockoutDuration(objects, user)
            Return duration = 0 OrElse DateTime.UtcNow.ToFileTimeUtc() < lockoutTime + duration
        End Function

        Public Shared Function IsExpired(ByVal user As DirectoryObject) As Boolean
            Dim expires As Long = user.Number("accountExpires")
            Return expires > 0 AndAlso expires < Long.MaxValue AndAlso expires < DateTime.UtcNow.ToFileTimeUtc()
        End Function

        ''' <summary>
        ''' Refuses a password that the user's PSO, else its domain, does not allow: too short, or with
        ''' complexity on, fewer than three of the four character classes or holding the account name.
        ''' </summary>
        Public Shared Sub CheckPolicy(ByVal objects As List(Of DirectoryObject), ByVal user As DirectoryObject, ByVal password As String)
            Dim minimum As Long
            Dim complex As Boolean
            Dim pso As DirectoryObject = GetResultantPSO(objects, user)
            If pso IsNot Nothing Then
                minimum = pso.Number("msDS-MinimumPasswordLength")
                complex = String.Equals(pso.First("msDS-PasswordComplexityEnabled"), "TRUE", StringComparison.OrdinalIgnoreCase)
            Else
                Dim domain As DirectoryObject = DomainOf(objects, user)
                minimum = domain.Number("minPwdLength")
                complex = (domain.Number("pwdProperties") And 1) = 1
            End If
            ' Only the length is checked here, plus, with complexity on, the character classes and
            ' the account name; unlike AD, the stub checks neither password history nor minimum
            ' password age, and it does not refuse parts of the display name as AD's complexity
            ' rule does.
            Dim good As Boolean = password.Length >= minimum
            If complex Then
                Dim classes As Integer = 0
                If password.Any(Function(c) Char.IsUpper(c)) Then classes += 1
                If password.Any(Function(c) Char.IsLower(c)) Then classes += 1
                If password.Any(Function(c) Char.IsDigit(c)) Then classes += 1
                If password.Any(Function(c) Not Char.IsLetterOrDigit(c)) Then classes += 1
                Dim account As String = user.First("sAMAccountName")
                good = good AndAlso classes >= 3 AndAlso Not (account.Length >= 3 AndAlso password.IndexOf(account, StringComparison.OrdinalIgnoreCase) >= 0)
            End If
            If Not good Then
                Throw New COMException("The password does not meet the password policy requirements. Check the minimum password length, password complexity and password history requirements. (Exception from HRESULT: 0x800708C5)", &H800708C5)
            End If
        End Sub
    End Class

End Namespace
