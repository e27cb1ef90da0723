' Stand-in for System.DirectoryServices: DirectoryEntry and its property cache, over the LDIF
' directory of DirectoryStore. Only the members that the project calls.
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace System.DirectoryServices

    <Flags>
    Public Enum AuthenticationTypes
        None = 0
        Secure = 1
        Encryption = 2
        SecureSocketsLayer = 2
        ReadonlyServer = 4
        Anonymous = 16
        FastBind = 32
        Signing = 64
        Sealing = 128
        Delegation = 256
        ServerBind = 512
    End Enum

    ''' <summary>An ADSI large integer: a 64-bit value read through HighPart and LowPart.</summary>
    Public Class LargeInteger
        Friend ReadOnly Value As Long

        Friend Sub New(ByVal value As Long)
            Me.Value = value
        End Sub

        Public ReadOnly Property HighPart() As Integer
            Get
                Return CInt(Value >> 32)
            End Get
        End Property

        Public ReadOnly Property LowPart() As Integer
            Get
                Return BitConverter.ToInt32(BitConverter.GetBytes(Value), 0)
            End Get
        End Property
    End Class

    Public Class DirectoryEntry
        Implements IDisposable

        Private _path As String = ""
        Private _properties As PropertyCollection
        Private _unlock As Boolean
        Private _created As DirectoryObject
        Friend Username As String
        Friend Password As String
        Friend AuthenticationType As AuthenticationTypes = AuthenticationTypes.Secure

        Public Sub New()
        End Sub

        Public Sub New(ByVal path As String)
            _path = path
        End Sub

        Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String)
            Me.New(path)
            Me.Username = username
            Me.Password = password
        End Sub

        Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String, ByVal authenticationType As AuthenticationTypes)
            Me.New(path, username, password)
            Me.AuthenticationType = authenticationType
        End Sub

        ''' <summary>Opens an ADSI object, such as a group that Invoke("Groups") gives.</summary>
        Public Sub New(ByVal adsObject As Object)
            ' Accepts only another DirectoryEntry and copies its path and credentials; the real
            ' constructor wraps a native ADSI COM object.
            Dim other As DirectoryEntry = TryCast(adsObject, DirectoryEntry)
            If other Is Nothing Then Throw New ArgumentException("adsObject is not an ADSI object.")
            _path = other._path
            Username = other.Username
            Password = other.Password
            AuthenticationType = other.AuthenticationType
        End Sub

        Public Property Path() As String
            Get
                Return _path
            End Get
            Set(ByVal value As String)
                _path = value
                _properties = Nothing
            End Set
        End Property

        ''' <summary>"LDAP://host/" of the path; whatever the host, it is this machine's directory.</summary>
        Friend ReadOnly Property Prefix() As String
            Get
                Dim start As Integer = _path.IndexOf("://", StringComparison.Ordinal) + 3
                Dim slash As Integer = _path.IndexOf("/"c, start)
                If slash < 0 Then Return If(_path.IndexOf("="c) > 0, _path.Substring(0, start), _path & "/")
                If _path.Substring(start, slash - start).Contains("=") Then Return _path.Substring(0, start)
                Return _path.Substring(0, slash + 1)
            End Get
        End Property

        Friend ReadOnly Property Dn() As String
            Get
                Return If(_path.Length <= Prefix.Length, "", _path.Substring(Prefix.Length))
            End Get
        End Property

        ''' <summary>IIS:// paths are served from the metabase file, the others from the directory file.</summary>
        Friend ReadOnly Property StoreFile() As String
            Get
                If _path.StartsWith("IIS:", StringComparison.OrdinalIgnoreCase) Then Return DirectoryStore.MetabaseFile
                Return DirectoryStore.DirectoryFile
            End Get
        End Property

        Private Function Fetch(ByVal objects As List(Of DirectoryObject)) As DirectoryObject
            If _created IsNot Nothing Then Return _created
            DirectoryStore.Authenticate(objects, Username, Password)
            Dim item As DirectoryObject = DirectoryStore.Find(objects, Dn)
            If item Is Nothing Then Throw New COMException("There is no such object on the server." & vbCrLf, &H80072030)
            Return item
        End Function

        Public ReadOnly Property Properties() As PropertyCollection
            Get
                If _properties Is Nothing Then
                    _properties = DirectoryStore.Read(StoreFile, Function(objects) New PropertyCollection(Fetch(objects)))
                End If
                Return _properties
            End Get
        End Property

        Public ReadOnly Property Parent() As DirectoryEntry
            Get
                Return New DirectoryEntry(Prefix & DirectoryStore.ParentDn(Dn), Username, Password, AuthenticationType)
            End Get
        End Property

        Public ReadOnly Property SchemaClassName() As String
            Get
                Dim classes As PropertyValueCollection = Properties("objectClass")
                Return CStr(classes(classes.Count - 1))
            End Get
        End Property

        ''' <summary>Calls an ADSI method; a failure comes wrapped in a TargetInvocationException, as ADSI's do.</summary>
        Public Function Invoke(ByVal methodName As String, ByVal ParamArray args() As Object) As Object
            DirectoryStore.Read(StoreFile, Function(objects) Fetch(objects))
            Try
                ' Only Groups, SetPassword, Create and SetInfo are handled here, and any other
                ' name fails as unknown; the real Invoke passes any method name to the ADSI
                ' object.
                Select Case methodName.ToLowerInvariant()
                    Case "groups"
                        ' Groups gives a List of DirectoryEntry built from memberOf, where real
                        ' ADSI gives a collection of native group objects.
                        Return DirectoryStore.Read(StoreFile, Function(objects) Fetch(objects).Values("memberOf").ConvertAll(Function(group) New DirectoryEntry(Prefix & group, Username, Password, AuthenticationType)))
                    Case "setpassword"
                        Return DirectoryStore.Use(StoreFile, Function(objects) SetPassword(Fetch(objects), objects, CStr(args(0))))
                    Case "create"
                        ' Create returns a DirectoryEntry that stays in memory until CommitChanges
                        ' adds it, with the class argument stored as KeyType. The real call
                        ' returns a native ADSI object.
                        Dim child As New DirectoryEntry(_path & "/" & CStr(args(1)), Username, Password, AuthenticationType)
                        If DirectoryStore.Read(StoreFile, Function(objects) DirectoryStore.Find(objects, child.Dn)) IsNot Nothing Then
                            Throw New COMException("Cannot create a file when that file already exists.", &H800700B7)
                        End If
                        child._created = New DirectoryObject With {.Dn = child.Dn}
                        child._created.Attributes("KeyType") = New List(Of String) From {CStr(args(0))}
                        Return child
                    Case "setinfo"
                        CommitChanges()
                        Return Nothing
                    Case Else
                        Throw New COMException("Unknown name.", &H80020006)
                End Select
            Catch ex As Exception
                Throw New TargetInvocationException(ex)
            End Try
        End Function

        Private Shared Function SetPassword(ByVal user As DirectoryObject, ByVal objects As List(Of DirectoryObject), ByVal password As String) As Tuple(Of Boolean, Object)
            DirectoryStore.CheckPolicy(objects, user, password)
            user.Attributes(DirectoryStore.PasswordAttribute) = New List(Of String) From {DirectoryStore.HashPassword(password)}
            user.Attributes("pwdLastSet") = New List(Of String) From {DateTime.UtcNow.ToFileTimeUtc().ToString()}
            user.Attributes("userAccountControl") = New List(Of String) From {(user.Number("userAccountControl") And Not DirectoryStore.UF_PASSWORD_EXPIRED).ToString()}
            Return Tuple.Create(True, CObj(Nothing))
        End Function

        ''' <summary>Sets an ADSI property; IsAccountLocked False unlocks the account at CommitChanges.</summary>
        Public Sub InvokeSet(ByVal propertyName As String, ByVal ParamArray args() As Object)
            If String.Equals(propertyName, "IsAccountLocked", StringComparison.OrdinalIgnoreCase) Then
                _unlock = Not CBool(args(0))
            Else
                Properties(propertyName).Value = args(0)
            End If
        End Sub

        ''' <summary>Writes the changed properties to the directory. pwdLastSet -1 stands for now.</summary>
        Public Sub CommitChanges()
            DirectoryStore.Use(StoreFile,
                Function(objects)
                    Dim item As DirectoryObject = Fetch(objects)
                    If _created IsNot Nothing Then
                        If DirectoryStore.Find(objects, item.Dn) IsNot Nothing Then Throw New COMException("Cannot create a file when that file already exists.", &H800700B7)
                        objects.Add(item)
                    End If
                    If _properties IsNot Nothing Then
                        For Each name As String In _properties.ChangedNames()
                            Dim texts As List(Of String) = _properties(name).Texts()
                            If String.Equals(name, "pwdLastSet", StringComparison.OrdinalIgnoreCase) AndAlso texts.Count = 1 AndAlso texts(0) = "-1" Then
                                texts(0) = DateTime.UtcNow.ToFileTimeUtc().ToString()
                            End If
                            If texts.Count = 0 Then item.Attributes.Remove(name) Else item.Attributes(name) = texts
                        Next
                    End If
                    If _unlock Then
                        item.Attributes("lockoutTime") = New List(Of String) From {"0"}
                        item.Attributes("userAccountControl") = New List(Of String) From {(item.Number("userAccountControl") And Not DirectoryStore.UF_LOCKOUT).ToString()}
                    End If
                    Return Tuple.Create(True, True)
                End Function)
            ' The cache is dropped after every commit here, so the next Properties read reloads
            ' from the store; the real class keeps its cache.
            _properties = Nothing
            _unlock = False
            _created = Nothing
        End Sub

        ''' <summary>
        ''' Does nothing here; the real Dispose releases the entry's ADSI COM object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The property cache of a DirectoryEntry.</summary>
    Public Class PropertyCollection
        Private ReadOnly _values As New Dictionary(Of String, PropertyValueCollection)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal item As DirectoryObject)
            For Each pair As KeyValuePair(Of String, List(Of String)) In item.Attributes
                If String.Equals(pair.Key, DirectoryStore.PasswordAttribute, StringComparison.OrdinalIgnoreCase) Then Continue For
                _values(pair.Key) = New PropertyValueCollection(pair.Value.ConvertAll(Function(v) DirectoryStore.Typed(pair.Key, v, True)))
            Next
            _values("distinguishedName") = New PropertyValueCollection(New List(Of Object) From {item.Dn})
        End Sub

        Public Function Contains(ByVal propertyName As String) As Boolean
            Return _values.ContainsKey(propertyName) AndAlso _values(propertyName).Count > 0
        End Function

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                If Not _values.ContainsKey(propertyName) Then _values(propertyName) = New PropertyValueCollection(New List(Of Object))
                Return _values(propertyName)
            End Get
        End Property

        Friend Function ChangedNames() As List(Of String)
            Return _values.Keys.Where(Function(k) _values(k).Changed).ToList()
        End Function
    End Class

    Public Class PropertyValueCollection
        Implements IEnumerable

        Private ReadOnly _items As List(Of Object)
        Friend Changed As Boolean

        Friend Sub New(ByVal items As List(Of Object))
            _items = items
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>Nothing, the single value, or an array of all values.</summary>
        Public Property Value() As Object
            Get
                If _items.Count = 0 Then Return Nothing
                If _items.Count = 1 Then Return _items(0)
                Return _items.ToArray()
            End Get
            Set(ByVal value As Object)
                _items.Clear()
                If TypeOf value Is Array AndAlso Not TypeOf value Is Byte() Then
                    For Each element As Object In CType(value, Array)
                        _items.Add(element)
                    Next
                ElseIf value IsNot Nothing Then
                    _items.Add(value)
                End If
                Changed = True
            End Set
        End Property

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return _items(index)
            End Get
            Set(ByVal value As Object)
                _items(index) = value
                Changed = True
            End Set
        End Property

        Friend Function Texts() As List(Of String)
            Return _items.ConvertAll(Function(v) DirectoryStore.ToText(v))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

End Namespace
