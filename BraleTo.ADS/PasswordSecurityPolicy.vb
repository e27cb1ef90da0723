Imports System.DirectoryServices

''' <summary>
''' The PasswordSecurityPolicy shadow class
''' </summary>
Public Class PasswordSecurityPolicy
    Private PolicyAttribs As String()
    Private _policyAttributes As System.DirectoryServices.ResultPropertyCollection

    ''' <summary>
    ''' Active Directory stores these policy intervals as negative counts of 100-nanosecond units,
    ''' which is the same unit as TimeSpan ticks. For example, "-18000000000" becomes 18000000000
    ''' ticks, or 30 minutes. The most negative value, which stands for "never", becomes
    ''' Long.MaxValue, the ticks of TimeSpan.MaxValue. Long.Parse throws on text that is not a whole number.
    ''' </summary>
    Private Shared Function GetAbsValue(ByVal intervalText As String) As Long
        Dim interval As Long = Long.Parse(intervalText)
        If interval = Long.MinValue Then Return Long.MaxValue
        Return Math.Abs(interval)
    End Function

    ''' <summary>
    ''' Returns the distinguished name of the password settings object that applies to the entry at
    ''' dn, or an empty string when no msDS-ResultantPSO value comes back.
    ''' </summary>
    Public Shared Function GetUserPSO(ByVal dn As String, ByVal UserName As String, ByVal Password As String) As String
        Dim de As DirectoryEntry = New DirectoryEntry(dn, UserName, Password)
        ' A base scope with a match-all filter reads only the entry named by dn, not its children.
        Dim ds As DirectorySearcher = New DirectorySearcher(de, _
                                                     "(objectClass=*)", _
                                                     Nothing, _
                                                     SearchScope.Base)
        ' msDS-ResultantPSO is a constructed attribute, so the directory returns it only when it
        ' is requested by name.
        ds.PropertiesToLoad.AddRange(New String() {"msds-ResultantPSO"})
        Dim pso As String = ""
        Try
            Dim sr As SearchResult = ds.FindOne()
            ' Lookups on the result ignore case, so this spelling still matches the loaded attribute.
            If sr.Properties.Contains("msds-ResultantPSO") Then
                pso = CStr(sr.Properties("msds-ResultantPSO")(0))
            End If
        Finally
            ds.Dispose()
            de.Dispose()
        End Try
        Return pso
    End Function

    Public Sub New(ByVal DomainRoot As DirectoryEntry, ByVal PasswordSecurityObjectDistinguishedName As String)

        ' Only these attributes are loaded. Any attribute not listed reads as absent in the
        ' properties below and falls back to their defaults.
        PolicyAttribs = New String() {"name", _
                                "msDS-LockoutDuration", _
                                "msDS-LockoutObservationWindow", _
                                "msDS-LockoutThreshold", _
                                "msDS-MaximumPasswordAge", _
                                "msDS-MinimumPasswordAge", _
                                "msDS-MinimumPasswordLength", _
                                "msDS-PasswordComplexityEnabled", _
                                "msDS-PasswordHistoryLength", _
                                "msDS-PasswordReversibleEncryptionEnabled", _
                                "msDS-PasswordSettingsPrecedence", _
                                "msDS-PSOAppliesTo"}

        ' Both arguments are checked before any search. When both are missing, the DomainRoot
        ' error is the one raised.
        If DomainRoot IsNot Nothing AndAlso Not String.IsNullOrEmpty(PasswordSecurityObjectDistinguishedName) Then

            Dim searchFilter As String = String.Format("(distinguishedName={0})", ADSIUtil.EscapeLdapValue(PasswordSecurityObjectDistinguishedName))
            ' With no scope given, the search covers DomainRoot and everything below it, so the
            ' object must lie under that root.
            Dim psoSearch As DirectorySearcher = New DirectorySearcher(DomainRoot, _
                                                                 searchFilter, _
                                                                 PolicyAttribs)
            Dim psoResult As SearchResult = psoSearch.FindOne()

            ' A missing object and an unreadable one both give no result, so the message names
            ' both causes.
            If psoResult Is Nothing Then
                Throw New System.ArgumentException("PasswordSecurityObjectDistinguishedName does not exist or the credentials used have insufficient privileges to view the security policy.")
            End If

            _policyAttributes = psoResult.Properties

        ElseIf DomainRoot Is Nothing Then
            Throw New System.ArgumentException("DomainRoot argument is null.")
        ElseIf String.IsNullOrEmpty(PasswordSecurityObjectDistinguishedName) Then
            Throw New System.ArgumentException("PasswordSecurityObjectDistinguishedName is null or empty.")
        End If

    End Sub

    Public ReadOnly Property Name() As String
        Get
            ' Reads the first value without a Contains check, unlike the other properties.
            Return CStr(_policyAttributes("name")(0))
        End Get
    End Property

    ''' <summary>
    ''' Gets a read-only collection of Active Directory attributes for the selected password policy.
    ''' </summary>
    ''' <value>A <see cref = "System.DirectoryServices.ResultPropertyCollection">ResultPropertyCollection</see> containing the Active Directory atttributes for the password policy.</value>
    Public ReadOnly Property PolicyAttributes() As ResultPropertyCollection
        Get
            Return _policyAttributes
        End Get
    End Property

    ''' <summary>
    ''' Gets the time that a account locks out.
    ''' </summary>
    ''' <value>A <see cref = "System.TimeSpan">TimeSpan</see> that contains the length of time before a account lockout is reset.</value>
    Public ReadOnly Property LockoutDuration() As TimeSpan
        Get
            Dim propertyName As String = "msDS-LockoutDuration"
            ' An absent or zero value returns TimeSpan.MaxValue, so callers must test for MaxValue
            ' rather than zero to detect the unset case.
            If _policyAttributes.Contains(propertyName) Then
                Dim lockoutDurationTicks As Long = GetAbsValue(CStr(_policyAttributes(propertyName)(0)))
                If lockoutDurationTicks > 0 Then
                    Return TimeSpan.FromTicks(lockoutDurationTicks)
                End If
            End If
            Return TimeSpan.MaxValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the minimum amount of time before failed log on counters of a user account are reset.
    ''' </summary>
    ''' <value>A <see cref = "System.TimeSpan">TimeSpan</see> that contains the minimum amount of time before failed log on counters of a user account are reset.</value>
    Public ReadOnly Property LockoutObservationWindow() As TimeSpan
        Get
            Dim propertyName As String = "msDS-LockoutObservationWindow"
            ' The same rule as LockoutDuration applies: zero or absent gives TimeSpan.MaxValue.
            If _policyAttributes.Contains(propertyName) Then
                Dim observationWindowTicks As Long = GetAbsValue(CStr(_policyAttributes(propertyName)(0)))
                If observationWindowTicks > 0 Then
                    Return TimeSpan.FromTicks(observationWindowTicks)
                End If
            End If
            Return TimeSpan.MaxValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of failed log on attempts to a user account before the account is locked out.
    ''' </summary>
    ''' <value>An <see cref = "System.Int32">Int32</see> that contains the number of failed log on attempts before a user account is locked out.</value>
    Public ReadOnly Property LockoutThreshold() As Integer
        Get
            Dim propertyName As String = "msDS-LockoutThreshold"
            If _policyAttributes.Contains(propertyName) Then
                ' An absent value gives 0. A stored value that is not an integer makes Int32.Parse
                ' throw, as in the other integer properties.
                Return Int32.Parse(CStr(_policyAttributes(propertyName)(0)))
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Gets the maximum time limit that a password can be used before the specified user account is required to change the password.
    ''' </summary>
    ''' <value>A <see cref = "System.TimeSpan">TimeSpan</see> that contains the maximum time limit that a password can be used before the specified user password has to be changed.</value>
    Public ReadOnly Property MaximumPasswordAge() As TimeSpan
        Get
            Dim propertyName As String = "msDS-MaximumPasswordAge"
            ' Zero or absent gives TimeSpan.MaxValue.
            If _policyAttributes.Contains(propertyName) Then
                Dim passwordAgeTicks As Long = GetAbsValue(CStr(_policyAttributes(propertyName)(0)))
                If passwordAgeTicks > 0 Then
                    Return TimeSpan.FromTicks(passwordAgeTicks)
                End If
            End If

            Return TimeSpan.MaxValue
        End Get

    End Property

    ''' <summary>
    ''' Gets the minimum time limit that a password can be used before the specified user account is required to change the password.
    ''' </summary>
    ''' <value>A <see cref = "System.TimeSpan">TimeSpan</see> that contains the minimum time limit that a password can be used before the specified user password has to be changed.</value>
    Public ReadOnly Property MinimumPasswordAge() As TimeSpan
        Get
            Dim propertyName As String = "msDS-MinimumPasswordAge"
            If _policyAttributes.Contains(propertyName) Then
                Dim passwordAgeTicks As Long = GetAbsValue(CStr(_policyAttributes(propertyName)(0)))
                If passwordAgeTicks > 0 Then
                    Return TimeSpan.FromTicks(passwordAgeTicks)
                End If
            End If
            ' Unlike the other intervals, zero or absent gives TimeSpan.MinValue, which is
            ' negative, so any elapsed time compares as already past the minimum age.
            Return TimeSpan.MinValue
        End Get
    End Property

    ''' <summary>
    ''' Gets the minimum number of characters that a password can contain.
    ''' </summary>
    ''' <value>An <see cref = "System.Int32">Int32</see> that specifies the minimum password length.</value>
    Public ReadOnly Property MinimumPasswordLength() As Integer
        Get
            Dim propertyName As String = "msDS-MinimumPasswordLength"
            If _policyAttributes.Contains(propertyName) Then
                Return Int32.Parse(CStr(_policyAttributes(propertyName)(0)))
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates whether passwords must meet Active Directory complexity requirements.
    ''' </summary>
    Public ReadOnly Property PasswordComplexityEnabled() As Boolean
        Get
            Dim propertyName As String = "msDS-PasswordComplexityEnabled"
            If _policyAttributes.Contains(propertyName) Then
                ' The directory returns this attribute as a Boolean, and its CStr form "True" or
                ' "False" is what Boolean.Parse accepts.
                Return Boolean.Parse(CStr(_policyAttributes(propertyName)(0)))
            End If
            Return False
        End Get

    End Property

    ''' <summary>
    ''' Gets the number of previous passwords that that should be stored for a user account.
    ''' </summary>
    ''' <value>An <see cref = "System.Int32">Int32</see> that specifies the number of previous passwords that should be stored.</value>
    Public ReadOnly Property PasswordHistoryLength() As Integer
        Get
            Dim propertyName As String = "msDS-PasswordHistoryLength"
            If _policyAttributes.Contains(propertyName) Then
                Return Int32.Parse(CStr(_policyAttributes(propertyName)(0)))
            End If
            Return 0
        End Get

    End Property

    ''' <summary>
    ''' Gets a value that indicates whether the directory stores password using reversible encryption.
    ''' </summary>
    Public ReadOnly Property PasswordReversibleEncryptionEnabled() As Boolean
        Get
            Dim propertyName As String = "msDS-PasswordReversibleEncryptionEnabled"
            If _policyAttributes.Contains(propertyName) Then
                Return Boolean.Parse(CStr(_policyAttributes(propertyName)(0)))
            End If
            Return False
        End Get

    End Property

    ''' <summary>
    ''' Gets the precedence of a password policy if more than one policy applies resulting in conflicting settings. Lower numbers have higher precedence.
    ''' </summary>
    ''' <value>An <see cref = "System.Int32">Int32</see> that contains the resultant password setting precedence.</value>
    Public ReadOnly Property PasswordSettingsPrecedence() As Integer
        Get
            Dim propertyName As String = "msDS-PasswordSettingsPrecedence"
            If _policyAttributes.Contains(propertyName) Then
                Return Int32.Parse(CStr(_policyAttributes(propertyName)(0)))
            End If
            ' An absent value returns 0, which is below any positive precedence and so ranks first
            ' where lower numbers win.
            Return 0
        End Get

    End Property
    ''' <summary>
    ''' Gets the distinguished name of the Active Directory Users and Computers containers or security groups where this password setting was configured.
    ''' </summary>
    ''' <value>A <see cref = "System.String">String</see> that contains domain path of OU or Security Group where the password settings is applied to.</value>
    Public ReadOnly Property PSOAppliesTo() As String
        Get
            Dim propertyName As String = "msDS-PSOAppliesTo"
            If _policyAttributes.Contains(propertyName) Then
                ' This attribute can hold several names. Only the first is returned; the rest
                ' remain in PolicyAttributes.
                Return CStr(_policyAttributes(propertyName)(0))
            End If
            Return String.Empty
        End Get

    End Property

End Class
