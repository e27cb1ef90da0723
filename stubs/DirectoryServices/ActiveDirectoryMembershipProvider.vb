' Stand-in for the Active Directory membership provider (web.config's MyADMembershipProvider):
' signs users in against the LDIF directory of DirectoryStore. Only what the site calls.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.DirectoryServices
Imports System.Web.Security

Namespace DirectoryStandIn

    Public Class ActiveDirectoryMembershipProvider
        Inherits MembershipProvider

        Private _root As DirectoryEntry

        Public Overrides Property ApplicationName As String = "/"

        Public Overrides Sub Initialize(ByVal name As String, ByVal config As NameValueCollection)
            ' Only the connection settings are read here. The real provider also applies
            ' attributes such as enablePasswordReset, while the properties below keep fixed
            ' values.
            _root = New DirectoryEntry(ConfigurationManager.ConnectionStrings(config("connectionStringName")).ConnectionString, config("connectionUsername"), config("connectionPassword"))
            ' attributeMapUsername is dropped unused here; the real provider uses it to pick the
            ' attribute that usernames are matched against.
            For Each key As String In New String() {"connectionStringName", "connectionUsername", "connectionPassword", "attributeMapUsername"}
                config.Remove(key)
            Next
            MyBase.Initialize(name, config)
        End Sub

        ''' <summary>The account under the connection string's root, after the connection account has bound.</summary>
        Private Function Read(Of T)(ByVal username As String, ByVal action As Func(Of List(Of DirectoryObject), DirectoryObject, T)) As T
            Return DirectoryStore.Read(_root.StoreFile,
                Function(objects)
                    DirectoryStore.Authenticate(objects, _root.Username, _root.Password)
                    Dim account As DirectoryObject = DirectoryStore.FindAccount(objects, username)
                    If account IsNot Nothing AndAlso Not DirectoryStore.InScope(account.Dn, _root.Dn, SearchScope.Subtree) Then account = Nothing
                    Return action(objects, account)
                End Function)
        End Function

        ''' <summary>True for the right password of an enabled account that is neither locked out nor expired.</summary>
        Public Overrides Function ValidateUser(ByVal username As String, ByVal password As String) As Boolean
            If String.IsNullOrEmpty(username) Then Return False
            Return Read(username, Function(objects, account) DirectoryStore.CheckPassword(account, password) AndAlso
                (account.Number("userAccountControl") And DirectoryStore.UF_ACCOUNTDISABLE) = 0 AndAlso
                Not DirectoryStore.IsLocked(objects, account) AndAlso Not DirectoryStore.IsExpired(account))
        End Function

        Public Overrides Function GetUser(ByVal username As String, ByVal userIsOnline As Boolean) As MembershipUser
            If String.IsNullOrEmpty(username) Then Return Nothing
            Return Read(username,
                Function(objects, account)
                    If account Is Nothing Then Return Nothing
                    Dim never As New DateTime(1754, 1, 1)
                    ' The provider key is the DN string here, where the real provider gives a
                    ' SecurityIdentifier, and all five dates are fixed rather than read from the
                    ' account.
                    Return New MembershipUser(Name, account.First("sAMAccountName"), account.Dn, account.First("mail"), Nothing, Nothing,
                        (account.Number("userAccountControl") And DirectoryStore.UF_ACCOUNTDISABLE) = 0, DirectoryStore.IsLocked(objects, account),
                        never, never, never, never, never)
                End Function)
        End Function

        ''' <summary>
        ''' Throws here; the real provider finds the user by a SecurityIdentifier key.
        ''' </summary>
        Public Overrides Function GetUser(ByVal providerUserKey As Object, ByVal userIsOnline As Boolean) As MembershipUser
            Throw New NotSupportedException()
        End Function

        Public Overrides ReadOnly Property EnablePasswordRetrieval As Boolean = False
        Public Overrides ReadOnly Property EnablePasswordReset As Boolean = False
        Public Overrides ReadOnly Property RequiresQuestionAndAnswer As Boolean = False
        Public Overrides ReadOnly Property MaxInvalidPasswordAttempts As Integer = 5
        Public Overrides ReadOnly Property PasswordAttemptWindow As Integer = 30
        Public Overrides ReadOnly Property RequiresUniqueEmail As Boolean = False
        Public Overrides ReadOnly Property PasswordFormat As MembershipPasswordFormat = MembershipPasswordFormat.Hashed
        Public Overrides ReadOnly Property MinRequiredPasswordLength As Integer = 7
        Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters As Integer = 0
        Public Overrides ReadOnly Property PasswordStrengthRegularExpression As String = ""

        ''' <summary>
        ''' This and the members after it throw here. The real provider implements creating,
        ''' deleting, updating, unlocking, password changes and the user searches, though
        ''' GetPassword and GetNumberOfUsersOnline throw there too.
        ''' </summary>
        Public Overrides Function CreateUser(ByVal username As String, ByVal password As String, ByVal email As String, ByVal passwordQuestion As String, ByVal passwordAnswer As String, ByVal isApproved As Boolean, ByVal providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
            Throw New NotSupportedException()
        End Function

        Public Overrides Function ChangePasswordQuestionAndAnswer(ByVal username As String, ByVal password As String, ByVal newPasswordQuestion As String, ByVal newPasswordAnswer As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetPassword(ByVal username As String, ByVal answer As String) As String
            Throw New NotSupportedException()
        End Function

        Public Overrides Function ChangePassword(ByVal username As String, ByVal oldPassword As String, ByVal newPassword As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function ResetPassword(ByVal username As String, ByVal answer As String) As String
            Throw New NotSupportedException()
        End Function

        Public Overrides Sub UpdateUser(ByVal user As MembershipUser)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Function UnlockUser(ByVal userName As String) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetUserNameByEmail(ByVal email As String) As String
            Throw New NotSupportedException()
        End Function

        Public Overrides Function DeleteUser(ByVal username As String, ByVal deleteAllRelatedData As Boolean) As Boolean
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetAllUsers(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetNumberOfUsersOnline() As Integer
            Throw New NotSupportedException()
        End Function

        Public Overrides Function FindUsersByName(ByVal usernameToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
            Throw New NotSupportedException()
        End Function

        Public Overrides Function FindUsersByEmail(ByVal emailToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
            Throw New NotSupportedException()
        End Function
    End Class

End Namespace
