' Wraps Active Directory lookups and account administration for a web application. Everything runs
' through one DirectoryEntry that the constructor binds with an administrative account taken from
' application settings. Lookup methods build LDAP filters, pass every caller-supplied value
' through EscapeLdapValue, then search beneath that shared entry and return names, flags or a
' typed user table. Write operations find the user by sAMAccountName, change attributes or invoke
' ADSI methods, commit, and then append a comma-separated audit line to a log file under the site
' root. Status helpers decode userAccountControl bits and the 100-nanosecond LargeInteger times
' that Active Directory stores.
#Region " Namespaces "

Imports System
Imports System.IO
Imports System.Reflection

Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.Configuration

#End Region


''' <summary>
''' Each public query creates its own DirectorySearcher over m_obDirEntry, so every search is scoped
''' to the container that the connection string names.
''' </summary>
Public Class ADSIUtil

    Protected m_strErrors As String = ""
    Protected m_strRoot As String = ""
    ''' <summary>
    ''' This is the search root shared by every query in the class; only Initialize sets it, and it
    ''' stays Nothing if construction there throws.
    ''' </summary>
    Protected m_obDirEntry As DirectoryEntry

    ''' <summary>
    ''' The Boolean from Initialize is discarded here. A failed setup therefore shows up later as
    ''' exceptions inside the individual queries, which log them and return False, Nothing or an
    ''' empty result.
    ''' </summary>
    Public Sub New()
        Initialize()
    End Sub

    Public Function Initialize() As Boolean
        Try
            ' The "ADConnectionString" value serves as the ADsPath. Secure combined with Sealing
            ' requests an authenticated, encrypted connection using the DomainAdmin and
            ' DomainPassword settings.
            m_obDirEntry = New DirectoryEntry(System.Configuration.ConfigurationManager.ConnectionStrings("ADConnectionString").ConnectionString, ConfigurationManager.AppSettings("DomainAdmin"), ConfigurationManager.AppSettings("DomainPassword"), AuthenticationTypes.Secure Or AuthenticationTypes.Sealing)

        Catch e As Exception
            Tracing.WriteLog(e)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Asks PasswordSecurityPolicy.GetUserPSO for the policy object that applies to the given user.
    ''' An empty name means none applies, so Nothing is returned, and ResetPassword then falls back
    ''' to the domain policy.
    ''' </summary>
    Public Function GetPSO(ByVal de As System.DirectoryServices.DirectoryEntry) As PasswordSecurityPolicy

        Dim sUserPSO As String = PasswordSecurityPolicy.GetUserPSO(de.Path, ConfigurationManager.AppSettings("DomainAdmin"), ConfigurationManager.AppSettings("DomainPassword"))
        If sUserPSO = "" Then
            Return Nothing
        End If
        Return New PasswordSecurityPolicy(m_obDirEntry, sUserPSO)

    End Function

    Public Function GetDomainName() As String

        ' The connection string is passed as Impersonator's second argument. The Finally block
        ' reverts the impersonation even though the Try returns immediately.
        Dim oImpersonator As New Impersonator(ConfigurationManager.AppSettings("DomainAdmin"), ConfigurationManager.ConnectionStrings("ADConnectionString").ConnectionString, ConfigurationManager.AppSettings("DomainPassword"))
        oImpersonator.Impersonate()
        Try
            ' The value returned is the connection string text itself, not a name read from the
            ' directory.
            Return System.Configuration.ConfigurationManager.ConnectionStrings("ADConnectionString").ConnectionString
        Finally
            oImpersonator.Undo()
        End Try

    End Function

    ''' <summary>
    ''' Searches in two stages: first for the organizational unit whose OU attribute equals ouname,
    ''' then for a user with the given sAMAccountName beneath it, so users in nested OUs also count.
    ''' If no OU matches, FindOne returns Nothing, GetDirectoryEntry throws, and the Catch reports
    ''' False.
    ''' </summary>
    Public Function IsUserInOU(ByVal username As String, ByVal ouname As String) As Boolean

        Dim search As New DirectorySearcher(m_obDirEntry)

        search.Filter = "(&(objectClass=organizationalUnit)(OU=" & EscapeLdapValue(ouname) & "))"
        Try
            Dim OUSearchResults As SearchResult = search.FindOne()

            search = New DirectorySearcher(OUSearchResults.GetDirectoryEntry)
            search.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(username) & "))"

            Dim results As SearchResult = search.FindOne()

            If results Is Nothing Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Tracing.WriteLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' "domain users" is matched case-insensitively through ToLower and returns True before any
    ''' directory access. The ADSI Groups call used below lists groups held through the member
    ''' attribute, which does not include a user's primary group.
    ''' </summary>
    Public Function IsUserInGroup(ByVal username As String, ByVal groupname As String) As Boolean
        Dim search As New DirectorySearcher(m_obDirEntry)

        If groupname.ToLower = "domain users" Then
            Return True
        End If

        search.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(username) & "))"
        Try
            Dim results As SearchResult = search.FindOne()
            ' An unknown user leaves results as Nothing, so reading Path throws and the Catch
            ' returns False instead of propagating the error.
            Dim userEntry As New DirectoryEntry(results.Path)

            ' Invoking the ADSI "Groups" method yields group objects. Each one is wrapped in a
            ' DirectoryEntry so that its CN can be read and compared with groupname.
            Dim grps As Object = userEntry.Invoke("Groups")
            For Each grp As Object In CType(grps, IEnumerable)
                Dim groupEntry As New DirectoryEntry(grp)

                If groupEntry.Properties("CN").Value = groupname Then
                    Return True
                End If
            Next
            Return False

        Catch ex As Exception
            Tracing.WriteLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The default "*" is escaped with wildcards kept, so it matches every OU; callers may pass
    ''' patterns such as "Sales*" while parentheses and backslashes are still escaped. Results come
    ''' back sorted ascending by the OU attribute.
    ''' </summary>
    Public Function FindOUs(Optional ByVal filter As String = "*") As String()
        Dim sCol As New ArrayList

        Try

            Dim searcher As New DirectorySearcher(m_obDirEntry)

            searcher.Filter = "(&(objectClass=organizationalUnit)(OU=" & EscapeLdapValue(filter, True) & "))"
            searcher.Sort.PropertyName = "OU"
            searcher.Sort.Direction = System.DirectoryServices.SortDirection.Ascending

            Dim ousColl As SearchResultCollection = searcher.FindAll()

            For Each OU As SearchResult In ousColl
                Dim de As DirectoryEntry = OU.GetDirectoryEntry

                sCol.Add(de.Properties("OU").Value)
            Next

            Return sCol.ToArray(GetType(String))

        Catch ex As Exception
            Debug.Print(If(ex.InnerException, ex).Message)
            Tracing.WriteLog(ex)
            ' On failure the names gathered before the error are still returned. An empty array
            ' can therefore mean either no match or a failed search, and only the trace log tells
            ' them apart.
            Return sCol.ToArray(GetType(String))
        End Try

    End Function

    ''' <summary>
    ''' Returns the CN of each group that the ADSI Groups call lists for the user, in enumeration
    ''' order. Any failure, including an unknown user, yields whatever entries were collected so
    ''' far, possibly none.
    ''' </summary>
    Function GetUserGroupMembership(ByVal strUser As String) As Specialized.StringCollection
        Dim strcolResults As New Specialized.StringCollection

        Try
            Dim searcher As New DirectorySearcher(m_obDirEntry)

            searcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(strUser) & "))"

            Dim results As SearchResult = searcher.FindOne()
            Dim userEntry As New DirectoryEntry(results.Path)
            Dim grps As Object = userEntry.Invoke("Groups")
            For Each grp As Object In CType(grps, IEnumerable)
                Dim groupEntry As New DirectoryEntry(grp)
                strcolResults.Add(groupEntry.Properties("CN").Value)
            Next

        Catch ex As Exception
            Tracing.WriteLog(ex)
        End Try

        Return strcolResults

    End Function

    ''' <summary>
    ''' Collects the CN of each group returned by the user's ADSI Groups call, using the same steps
    ''' and giving the same result as GetUserGroupMembership. An unknown user or a failure gives a
    ''' partial or empty collection.
    ''' </summary>
    Function GetUserOUMembership(ByVal strUser As String) As Specialized.StringCollection
        Dim strcolResults As New Specialized.StringCollection

        Try
            Dim searcher As New DirectorySearcher(m_obDirEntry)

            searcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(strUser) & "))"

            Dim results As SearchResult = searcher.FindOne()
            Dim userEntry As New DirectoryEntry(results.Path)
            Dim grps As Object = userEntry.Invoke("Groups")
            For Each grp As Object In CType(grps, IEnumerable)
                Dim groupEntry As New DirectoryEntry(grp)
                strcolResults.Add(groupEntry.Properties("CN").Value)
            Next

        Catch ex As Exception
            Tracing.WriteLog(ex)
        End Try

        Return strcolResults

    End Function

    ''' <summary>
    ''' Matches groups by CN with wildcards allowed; the default "*" lists every group, sorted
    ''' ascending by CN. As in FindOUs, names gathered before a failure are still returned.
    ''' </summary>
    Public Function FindGroups(Optional ByVal filter As String = "*") As String()
        Dim sCol As New ArrayList
        Try

            Dim searcher As New DirectorySearcher(m_obDirEntry)
            searcher.Sort.PropertyName = "CN"
            searcher.Sort.Direction = System.DirectoryServices.SortDirection.Ascending
            searcher.Filter = "(&(objectClass=Group)(CN=" & EscapeLdapValue(filter, True) & "))"

            Dim groupColl As SearchResultCollection = searcher.FindAll()
            Dim de As DirectoryEntry
            For Each group As SearchResult In groupColl
                de = group.GetDirectoryEntry
                sCol.Add(de.Properties("CN").Value)
            Next

            Return sCol.ToArray(GetType(String))

        Catch ex As Exception
            Debug.Print(If(ex.InnerException, ex).Message)
            Tracing.WriteLog(ex)
            Return sCol.ToArray(GetType(String))
        End Try

    End Function

    ''' <summary>
    ''' Filters on and returns sAMAccountName values, but the server sorts by CN, so the array is
    ''' ordered by CN rather than by the names it contains. Wildcards in filter are honoured.
    ''' </summary>
    Public Function FindUsers(Optional ByVal filter As String = "*") As String()
        Dim sCol As New ArrayList
        Try

            Dim searcher As New DirectorySearcher(m_obDirEntry)
            searcher.Sort.PropertyName = "CN"
            searcher.Sort.Direction = System.DirectoryServices.SortDirection.Ascending
            searcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(filter, True) & "))"

            Dim resultsColl As SearchResultCollection = searcher.FindAll()
            Dim de As DirectoryEntry

            For Each result As SearchResult In resultsColl
                de = result.GetDirectoryEntry
                sCol.Add(de.Properties("sAMAccountName").Value)
            Next

            Return sCol.ToArray(GetType(String))

        Catch ex As Exception
            Debug.Print(If(ex.InnerException, ex).Message)
            Tracing.WriteLog(ex)
            Return sCol.ToArray(GetType(String))
        End Try
    End Function

    ''' <summary>
    ''' Enables the account by clearing only the ACCOUNTDISABLE bit (&amp;H2) of userAccountControl
    ''' and leaves the other flags untouched. Errors are appended to err rather than replacing it,
    ''' so one err string can gather messages across several calls.
    ''' </summary>
    Public Function EnableAccount(ByVal Modifier As String, ByVal username As String, ByRef err As String) As Boolean

        Try
            Dim searcher As New DirectorySearcher(m_obDirEntry)
            searcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(username) & "))"

            Dim oSearchResult As SearchResult = searcher.FindOne

            Dim de As DirectoryEntry = oSearchResult.GetDirectoryEntry

            Dim accountFlag As Integer = de.Properties("userAccountControl").Value

            ' A disabled normal account holds 514 (512 + 2); 514 And Not 2 gives 512, an enabled
            ' normal account. A value that is already enabled passes through unchanged.
            de.Properties("userAccountControl").Value = accountFlag And (Not &H2)
            de.CommitChanges()

            ' The audit line is written only after CommitChanges succeeds, in the form
            ' timestamp,modifier,action,username.
            AddtoLog(Now.ToString & "," & Modifier & ",Enable Account," & username)

            Return True

        Catch ex As Exception
            err &= If(ex.InnerException, ex).Message & vbNewLine
            Tracing.WriteLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Accepts either a bare logon name or a DOMAIN\name form. On success err is cleared and the
    ''' entry returned. If nothing matches, err is set to "No user found"; on an exception it holds
    ''' the inner exception's message when there is one. Both failure cases return Nothing.
    ''' </summary>
    Public Function GetUser(ByVal Username As String, ByRef err As String) As System.DirectoryServices.DirectoryEntry
        Try
            Dim oDirectorySearcher As New DirectorySearcher(m_obDirEntry)
            If Username.Contains("\") Then
                ' Only the text after the last backslash is searched for, so "DOMAIN\jsmith"
                ' becomes "jsmith". The domain part is ignored and the search stays within
                ' m_obDirEntry's scope.
                oDirectorySearcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(Username.Split("\"c)(Username.Split("\"c).GetUpperBound(0))) & "))"
            Else
                oDirectorySearcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(Username) & "))"
            End If
            Dim oSearchResult As SearchResult = oDirectorySearcher.FindOne
            If Not oSearchResult Is Nothing Then
                err = ""
                Dim de As DirectoryEntry = oSearchResult.GetDirectoryEntry
                Return de
            Else
                err = "No user found"
                Return Nothing
            End If
        Catch ex As Exception
            err = If(ex.InnerException, ex).Message
            Tracing.WriteLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears the lockout by setting the ADSI IsAccountLocked property to False and committing. A
    ''' missing user throws inside the Try, and the message is logged, appended to err and answered
    ''' with False.
    ''' </summary>
    Public Function UnlockAccount(ByVal Modifier As String, ByVal username As String, ByRef err As String) As Boolean

        Try
            Dim searcher As New DirectorySearcher(m_obDirEntry)
            searcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(username) & "))"

            Dim oSearchResult As SearchResult = searcher.FindOne

            Dim de As DirectoryEntry = oSearchResult.GetDirectoryEntry

            de.InvokeSet("IsAccountLocked", New Object() {False})
            de.CommitChanges()

            AddtoLog(Now.ToString & "," & Modifier & ",Unlock Account," & username)

            Return True

        Catch ex As Exception
            err &= If(ex.InnerException, ex).Message & vbNewLine
            Tracing.WriteLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sets a new password through the ADSI SetPassword method, which does not need the old one,
    ''' then writes ChangeOnLogon into pwdLastSet. With the default -1, Active Directory stamps the
    ''' current time; passing 0 makes the user change the password at next logon.
    ''' </summary>
    Public Function ResetPassword(ByVal Modifier As String, _
                                  ByVal username As String, _
                                  ByVal NewPassword As String, _
                                  ByRef err As String, _
                                  Optional ByVal ChangeOnLogon As Integer = -1 _
                                 ) As Boolean
        ' Declared outside the Try so the Catch can tell whether the user entry was reached before
        ' the failure, and only then look up that user's password policy.
        Dim de As DirectoryEntry = Nothing
        Try
            Dim searcher As New DirectorySearcher(m_obDirEntry)
            searcher.Filter = "(&(objectClass=User)(sAMAccountName=" & EscapeLdapValue(username) & "))"

            Dim oSearchResult As SearchResult = searcher.FindOne

            de = oSearchResult.GetDirectoryEntry

            de.Invoke("SetPassword", New Object() {NewPassword})
            de.Properties("pwdLastSet").Value = ChangeOnLogon
            de.CommitChanges()

            AddtoLog(Now.ToString & "," & Modifier & ",Reset Password, " & username)

            Return True

        Catch ex As Exception
            Tracing.WriteLog(ex)
            Try
                err &= If(ex.InnerException, ex).Message & vbNewLine
                ' These three codes are handled as a policy rejection: a plain sentence is added
                ' and, when a policy with complexity enabled is found, the rules are appended as
                ' HTML. The codes are searched for in the accumulated err text, which may include
                ' messages from earlier calls.
                If err.IndexOf("0x80072035") > 0 Or err.IndexOf("0x800708C5") > 0 Or err.IndexOf("0x80070005") > 0 Then
                    err &= "The password does not meet the password policy requirements."

                    Dim pso As PasswordSecurityPolicy = Nothing
                    ' A fresh ADSIUtil is built here just to call GetPSO, which uses the
                    ' configured credentials and this new instance's bound entry.
                    Dim oADSIUtil As New ADSIUtil
                    If Not de Is Nothing Then
                        pso = oADSIUtil.GetPSO(de)
                    End If

                    ' A PSO that applies takes precedence over the domain default. When the chosen
                    ' policy has complexity turned off, only the single sentence added above
                    ' remains.
                    If Not pso Is Nothing Then
                        If pso.PasswordComplexityEnabled Then
                            err &= "<BR/>Passwords must meet the following minimum requirements:<br/>" & _
                            "1. Not contain all or part of the user's account name.<br/>" & _
                            "2. Be at least " & pso.MinimumPasswordLength & " characters in length.<br/>" & _
                            "3. Contain characters from three of the following four categories:<br/>"

                            err &= "&nbsp;&nbsp;a.English uppercase characters (A through Z)<br/>" & _
                                   "&nbsp;&nbsp;b.English lowercase characters (a through z)<br/>" & _
                                   "&nbsp;&nbsp;c.Base 10 digits (0 through 9)<br/>" & _
                                   "&nbsp;&nbsp;d.Non-alphabetic characters (for example, !, $, #, %)<br/>" & _
                                   "4. Not be one of the last " & pso.PasswordHistoryLength & " passwords."
                        End If
                    Else

                        ' DomainAccountPolicy supplies the domain-wide minimum length and history
                        ' count when no PSO applies to the user, or when de is Nothing because the
                        ' search failed.
                        Dim daPolicy As New DomainAccountPolicy
                        If daPolicy.PasswordComplexity Then
                            err &= "<BR/>Passwords must meet the following minimum requirements:<br/>" & _
                           "1. Not contain all or part of the user's account name.<br/>" & _
                           "2. Be at least " & daPolicy.MinPasswordLength & " characters in length.<br/>" & _
                           "3. Contain characters from three of the following four categories:<br/>"

                            err &= "&nbsp;&nbsp;a.English uppercase characters (A through Z)<br/>" & _
                                   "&nbsp;&nbsp;b.English lowercase characters (a through z)<br/>" & _
                                   "&nbsp;&nbsp;c.Base 10 digits (0 through 9)<br/>" & _
                                   "&nbsp;&nbsp;d.Non-alphabetic characters (for example, !, $, #, %)<br/>" & _
                                   "4. Not be one of the last " & daPolicy.PasswordHistoryLength & " passwords."
                        End If

                    End If
                Else
                    ' For other errors only the text before the first "(" is kept, so "Some
                    ' message (details)" becomes "Some message ". A message without a parenthesis
                    ' gives IndexOf -1, and Split then returns the whole string unchanged.
                    If err.IndexOf("(") <> 0 Then
                        err = err.Split("("c)(0)
                    End If
                End If
            Catch ex2 As Exception
                ' If building the policy text fails, err is replaced by that secondary message,
                ' which discards everything accumulated so far.
                err = ex2.Message
                Tracing.WriteLog(ex2)
            End Try
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns a dsUser.UsersDataTable with one row per matching person. UserName, FirstName and
    ''' LastName are combined with AND and keep their wildcards, an empty UserName matches any
    ''' account, and limit caps the server result count only when it is positive.
    ''' </summary>
    Public Function GetUsersList(ByVal UserName As String, ByVal FirstName As String, ByVal LastName As String, ByRef err As String, Optional ByVal limit As Integer = 0) As DataTable
        err = ""

        Dim oUsers As New dsUser.UsersDataTable
        Dim sAttributes As String = ""

        If UserName = "" Then
            UserName = "*"
        End If
        If FirstName <> "" Then
            sAttributes &= "(givenname=" & EscapeLdapValue(FirstName, True) & ")"
        End If
        If LastName <> "" Then
            sAttributes &= "(sn=" & EscapeLdapValue(LastName, True) & ")"
        End If
        ' sAttributes always ends with the ")" that closes the outer "(&" opened in the filter
        ' below. For UserName "", FirstName "Jo*" and LastName "", the filter becomes
        ' "(&(objectCategory=person)(objectClass=user)(sAMAccountName=*)(givenname=Jo*))".
        sAttributes &= ")"

        Dim searcher As New DirectorySearcher(m_obDirEntry)

        searcher.Filter = "(&(objectCategory=person)(objectClass=user)(sAMAccountName=" & EscapeLdapValue(UserName, True) & ")" & sAttributes
        searcher.Sort.PropertyName = "CN"
        searcher.Sort.Direction = System.DirectoryServices.SortDirection.Ascending

        If limit > 0 Then
            searcher.SizeLimit = limit
        End If

        searcher.PropertiesToLoad.Add("sAMAccountName")
        searcher.PropertiesToLoad.Add("givenname")
        searcher.PropertiesToLoad.Add("sn")
        searcher.PropertiesToLoad.Add("userAccountControl")
        searcher.PropertiesToLoad.Add("accountExpires")
        searcher.PropertiesToLoad.Add("accountExpirationDate")

        Dim usersColl As SearchResultCollection
        Dim user As SearchResult

        Try
            ' If the search fails, the searcher is disposed and the still-empty table is returned,
            ' with err holding the message plus the inner message when present.
            usersColl = searcher.FindAll
        Catch ex As Exception
            err = ex.Message
            Tracing.WriteLog(ex)
            If Not ex.InnerException Is Nothing Then
                err &= " " & ex.InnerException.Message
            End If
            searcher.Dispose()
            Return oUsers
        End Try

        ' Each row's values are read from the result's full DirectoryEntry. The lock, enabled,
        ' password-expiry and account-expiry columns are computed by the helpers below from
        ' lockoutTime, userAccountControl and accountExpires.
        For Each user In usersColl
            Dim de As DirectoryEntry = user.GetDirectoryEntry

            Dim AUser As dsUser.UsersRow
            AUser = oUsers.NewUsersRow

            AUser.User_Name = de.Properties("sAMAccountName").Value
            AUser.First_Name = de.Properties("givenname").Value
            AUser.Last_Name = de.Properties("sn").Value
            AUser.Lock_Status = IsAccountLocked(de)
            AUser.Enable_Status = IsAccountActive(de.Properties("userAccountControl").Value)
            AUser.Password_Expired = IsPasswordExpired(de.Properties("userAccountControl").Value)
            ' accountExpires comes back as a LargeInteger object, or Nothing when the attribute is
            ' absent, and is passed as is for IsAccountExpired to decode.
            Dim AccountExpirationDate = de.Properties("accountExpires").Value
            AUser.Expired_Status = IsAccountExpired(AccountExpirationDate)

            oUsers.Rows.Add(AUser)
        Next
        usersColl.Dispose()
        searcher.Dispose()

        Return oUsers

    End Function

    ''' <summary>
    ''' Converts accountExpires, a count of 100-nanosecond ticks from the datum built below, into a
    ''' DateTime and reports whether it lies in the past. A zero value equals the datum and means no
    ''' expiry. A value of 864000000000 ticks is one day past the datum, earlier than Now, so the
    ''' result is True. Values too large for DateTime throw, are logged, and give False.
    ''' </summary>
    Public Function IsAccountExpired(ByVal AccountExpirationDate As Object) As Boolean
        If AccountExpirationDate Is Nothing Then
            Return False
        End If

        Try
            Dim datum As New DateTime(1601, 1, 1)

            Dim ExpDate As DateTime = datum + New TimeSpan(LongFromLargeInteger(AccountExpirationDate))
            If ExpDate = datum Then
                Return False
            ElseIf ExpDate < Now Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Tracing.WriteLog(ex)
        End Try

        Return False
    End Function


    ''' <summary>
    ''' Tests the PASSWORD_EXPIRED bit &amp;H800000 (8388608) of userAccountControl. For example,
    ''' 8389120 (8388608 + 512) gives True, while plain 512 gives False.
    ''' </summary>
    Public Function IsPasswordExpired(ByVal userAccountControl As Integer) As Boolean
        Dim PASSWORD_EXPIRED As Integer = &H800000
        Dim expired As Integer = userAccountControl And PASSWORD_EXPIRED
        If expired > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' An account counts as active when the ACCOUNTDISABLE bit &amp;H2 is clear: 512 yields True
    ''' and 514 yields False.
    ''' </summary>
    Public Function IsAccountActive(ByVal userAccountControl As Integer) As Boolean
        Dim ADS_USERS_DISABLED As Integer = &H2
        Dim disabled As Integer = userAccountControl And ADS_USERS_DISABLED

        If disabled > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' First compares lockoutTime with the lockout duration from the user's PSO, or from the domain
    ''' policy when no PSO applies. Otherwise it falls back to the lockout bit in
    ''' userAccountControl. Any exception while reading the times is logged and also leads to that
    ''' fallback.
    ''' </summary>
    Private Function IsAccountLocked(ByVal user As DirectoryEntry) As Boolean
        ' check if the user directory entry is enabled for lockout
        If user.Properties.Contains("lockoutTime") Then

            'if the lockout duration is 0 then the account remains locked out until it is manually unlocked
            'if any other lockout duration is set, then it's the time required to elapse before the account is unlocked
            Dim LockoutTimeInTicks As Long
            Dim policy As DomainAccountPolicy
            Dim absLockoutTimeInTicks As Long
            Try
                LockoutTimeInTicks = LongFromLargeInteger(user.Properties("lockoutTime").Value)

                ' A lockoutTime of zero means the account is not currently locked out by time, so
                ' the duration lookup is skipped.
                If LockoutTimeInTicks <> 0 Then
                    Dim LockoutDateTime As DateTime = DateTime.FromFileTime(LockoutTimeInTicks)

                    'this code finds the domainDNS object in parents, just in case this if the user object in a child domain
                    Dim domainRoot As DirectoryEntry = user.Parent
                    While domainRoot.SchemaClassName <> "domainDNS"
                        domainRoot = domainRoot.Parent
                    End While

                    policy = New DomainAccountPolicy

                    ' Get the policy setting from PSO or from the current domain.
                    Dim strPSOFullName As String = PasswordSecurityPolicy.GetUserPSO(user.Path, ConfigurationManager.AppSettings("DomainAdmin"), ConfigurationManager.AppSettings("DomainPassword"))

                    If strPSOFullName = "" Then
                        absLockoutTimeInTicks = policy.LockoutDuration.Ticks
                    Else
                        Dim pso As New PasswordSecurityPolicy(policy.DomainRoot, strPSOFullName)
                        absLockoutTimeInTicks = pso.LockoutDuration.Ticks
                    End If

                    ' A lockout at 10:00 with a 30-minute duration still returns True at 10:20. At
                    ' 10:40 the comparison fails and control drops to the flag check at the end.
                    If absLockoutTimeInTicks = 0 Then
                        ' the account lockout time is infinite; an administrator has to unlock the account manually in LDAP
                        Return True
                    Else
                        'if this code is reached then the account is auto unlock after some time
                        If DateTime.Now.CompareTo(LockoutDateTime.AddTicks(absLockoutTimeInTicks)) < 0 Then
                            Return True
                        End If
                    End If
                End If
            Catch ex As Exception
                Tracing.WriteLog(ex)
            End Try
        End If

        'something else may have locked the account; check the flags to see
        Return checkUserAccountControlLockout(user)
    End Function

    ''' <summary>
    ''' Bit &amp;H10 (16) of userAccountControl is the lockout flag. For 528 (512 + 16), 528 And 16
    ''' equals 16, so the result is True; an entry without userAccountControl gives False.
    ''' </summary>
    Private Function checkUserAccountControlLockout(ByVal User As DirectoryEntry) As Boolean
        Const ADS_UF_LOCKOUT As Integer = &H10

        If User.Properties.Contains("userAccountControl") Then
            If (User.Properties("userAccountControl").Value And ADS_UF_LOCKOUT) = ADS_UF_LOCKOUT Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Replaces characters that carry meaning inside an LDAP filter value with a backslash and two
    ''' hex digits, so a value cannot end its clause or start a new one. "a*(b)" becomes
    ''' "a\2a\28b\29", or "a*\28b\29" when keepWildcards is True. Nothing becomes an empty string,
    ''' and the filter then asks for an empty value.
    ''' </summary>
    Friend Shared Function EscapeLdapValue(ByVal value As String, Optional ByVal keepWildcards As Boolean = False) As String
        If value Is Nothing Then
            Return String.Empty
        End If
        Dim sb As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            Select Case c
                Case "\"c
                    sb.Append("\5c")
                Case "*"c
                    If keepWildcards Then
                        sb.Append(c)
                    Else
                        sb.Append("\2a")
                    End If
                Case "("c
                    sb.Append("\28")
                Case ")"c
                    sb.Append("\29")
                Case ChrW(0)
                    sb.Append("\00")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Combines the HighPart and LowPart of an ADSI LargeInteger, read by late-bound reflection,
    ''' into one 64-bit value. LowPart is masked to its unsigned 32 bits so a negative half adds
    ''' correctly: HighPart 1 and LowPart -1 give 4294967296 + 4294967295 = 8589934591.
    ''' </summary>
    Private Function LongFromLargeInteger(ByVal largeInteger As Object) As Long
        ' this function is created according to this article:
        ' http://www.microsoft.com/msdn/citrix/howto/largeinteger.asp

        Dim highPart As Integer
        Dim lowPart As Integer

        Dim oType As Type = largeInteger.GetType()

        highPart = DirectCast(oType.InvokeMember("HighPart", BindingFlags.GetProperty, Nothing, largeInteger, Nothing), Integer)
        lowPart = DirectCast(oType.InvokeMember("LowPart", BindingFlags.GetProperty, Nothing, largeInteger, Nothing), Integer)

        Return (CLng(highPart) * 4294967296L) + (CLng(lowPart) And &HFFFFFFFFL)
    End Function

    ''' <summary>
    ''' Appends one line to application.log at the web application root, resolved through
    ''' HttpContext.Current, so it needs an active request; FileMode.Append creates the file if it
    ''' is missing. Bytes 0 to 255 are locked while the line is written and flushed. Errors raised
    ''' while writing are logged, and both streams are closed and disposed either way.
    ''' </summary>
    Private Sub AddtoLog(ByVal sdata As String)
        Dim strAppPath As String = System.Web.HttpContext.Current.Server.MapPath("~\application.log")

        Dim oFileStream As FileStream = New FileStream(strAppPath, FileMode.Append)
        Dim writer As StreamWriter = New StreamWriter(oFileStream)

        Dim start As Integer = 0
        Dim length As Integer = 256
        Try
            oFileStream.Lock(start, length)
            writer.BaseStream.Seek(0, SeekOrigin.Current)

            writer.Write(sdata & vbNewLine)

            writer.Flush()
            oFileStream.Unlock(start, length)

            writer.Close()
            oFileStream.Close()

            writer.Dispose()
            oFileStream.Dispose()
        Catch ex As Exception
            writer.Close()
            Tracing.WriteLog(ex)
            oFileStream.Close()
            writer.Dispose()
            oFileStream.Dispose()
        Finally

        End Try

    End Sub

End Class
