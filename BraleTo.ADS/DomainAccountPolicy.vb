Imports System.DirectoryServices
Imports System.Configuration

''' <summary>
''' The domain's password and lockout policy, read from the domain root named by the
''' ADConnectionString connection string with the DomainAdmin account.
''' </summary>
Public Class DomainAccountPolicy
    ''' <summary>
    ''' DomainRoot hands out this same entry rather than a new one, so callers of that property
    ''' share the connection opened here.
    ''' </summary>
    Private ReadOnly _domainRoot As DirectoryEntry
    ''' <summary>
    ''' Holds the six policy attributes, fetched once by the constructor. Every property below reads
    ''' this snapshot, so a policy changed in the directory shows only in a new instance.
    ''' </summary>
    Private ReadOnly _attributes As ResultPropertyCollection

    Public Sub New()
        ' Binds with the account and password from appSettings; Secure Or Sealing asks for an
        ' authenticated, encrypted connection. If the ADConnectionString entry is missing,
        ' ConnectionStrings returns Nothing and this line throws.
        _domainRoot = New DirectoryEntry(ConfigurationManager.ConnectionStrings("ADConnectionString").ConnectionString, ConfigurationManager.AppSettings("DomainAdmin"), ConfigurationManager.AppSettings("DomainPassword"), AuthenticationTypes.Secure Or AuthenticationTypes.Sealing)
        ' Base scope with the match-all filter returns only the object the path names, the domain
        ' root, which holds these policy attributes.
        Dim search As New DirectorySearcher(_domainRoot, "(objectClass=*)", New String() {"pwdProperties", "minPwdLength", "pwdHistoryLength", "minPwdAge", "maxPwdAge", "lockoutDuration"}, SearchScope.Base)
        _attributes = search.FindOne().Properties
        search.Dispose()
    End Sub

    Public ReadOnly Property DomainRoot() As DirectoryEntry
        Get
            Return _domainRoot
        End Get
    End Property

    Private Function GetValue(ByVal propertyName As String) As Long
        ' An attribute absent from the result reads as 0, so an unset length or history gives 0
        ' and an unset interval gives TimeSpan.Zero through GetInterval.
        If _attributes.Contains(propertyName) Then Return CLng(_attributes(propertyName)(0))
        Return 0
    End Function

    ' The directory keeps these intervals as negative counts of 100-nanosecond units; the most
    ' negative one stands for "never".
    Private Function GetInterval(ByVal propertyName As String) As TimeSpan
        If GetValue(propertyName) = Long.MinValue Then Return TimeSpan.MaxValue
        ' Math.Abs would overflow on Long.MinValue, which is why that value is caught first.
        ' Example: a maxPwdAge of -36288000000000 gives 36288000000000 ticks, which is 42 days.
        Return TimeSpan.FromTicks(Math.Abs(GetValue(propertyName)))
    End Function

    Public ReadOnly Property PasswordProperties() As PasswordProperties
        Get
            Return CType(GetValue("pwdProperties"), PasswordProperties)
        End Get
    End Property

    Public ReadOnly Property PasswordComplexity() As Boolean
        Get
            Return (PasswordProperties And PasswordProperties.DOMAIN_PASSWORD_COMPLEX) = PasswordProperties.DOMAIN_PASSWORD_COMPLEX
        End Get
    End Property

    Public ReadOnly Property MinPasswordLength() As Integer
        Get
            Return CInt(GetValue("minPwdLength"))
        End Get
    End Property

    Public ReadOnly Property PasswordHistoryLength() As Integer
        Get
            Return CInt(GetValue("pwdHistoryLength"))
        End Get
    End Property

    Public ReadOnly Property MinPasswordAge() As TimeSpan
        Get
            Return GetInterval("minPwdAge")
        End Get
    End Property

    Public ReadOnly Property MaxPasswordAge() As TimeSpan
        Get
            Return GetInterval("maxPwdAge")
        End Get
    End Property

    Public ReadOnly Property LockoutDuration() As TimeSpan
        Get
            Return GetInterval("lockoutDuration")
        End Get
    End Property
End Class
