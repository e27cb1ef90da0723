' Stand-in for System.DirectoryServices: DirectorySearcher and its results, over the LDIF directory
' of DirectoryStore. Only the members that the project calls.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Namespace System.DirectoryServices

    Public Enum SearchScope
        Base = 0
        OneLevel = 1
        Subtree = 2
    End Enum

    Public Enum SortDirection
        Ascending = 0
        Descending = 1
    End Enum

    Public Class SortOption
        Public Property PropertyName As String
        Public Property Direction As SortDirection
    End Class

    Public Class DirectorySearcher
        Implements IDisposable

        Public Property SearchRoot As DirectoryEntry
        Public Property Filter As String = "(objectClass=*)"
        Public Property SearchScope As SearchScope = SearchScope.Subtree
        Public Property Sort As New SortOption
        Public Property SizeLimit As Integer
        Public ReadOnly Property PropertiesToLoad As New StringCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal searchRoot As DirectoryEntry)
            Me.SearchRoot = searchRoot
        End Sub

        Public Sub New(ByVal searchRoot As DirectoryEntry, ByVal filter As String)
            Me.New(searchRoot)
            If filter IsNot Nothing Then Me.Filter = filter
        End Sub

        Public Sub New(ByVal searchRoot As DirectoryEntry, ByVal filter As String, ByVal propertiesToLoad() As String)
            Me.New(searchRoot, filter)
            If propertiesToLoad IsNot Nothing Then Me.PropertiesToLoad.AddRange(propertiesToLoad)
        End Sub

        Public Sub New(ByVal searchRoot As DirectoryEntry, ByVal filter As String, ByVal propertiesToLoad() As String, ByVal scope As SearchScope)
            Me.New(searchRoot, filter, propertiesToLoad)
            SearchScope = scope
        End Sub

        Public Function FindOne() As SearchResult
            Dim results As SearchResultCollection = FindAll()
            Return If(results.Count > 0, results(0), Nothing)
        End Function

        Public Function FindAll() As SearchResultCollection
            Dim root As DirectoryEntry = SearchRoot
            Dim parsed As SearchFilter = SearchFilter.Parse(Filter)
            Dim results As List(Of SearchResult) = DirectoryStore.Read(root.StoreFile,
                Function(objects)
                    DirectoryStore.Authenticate(objects, root.Username, root.Password)
                    If root.Dn.Length > 0 AndAlso DirectoryStore.Find(objects, root.Dn) Is Nothing Then
                        Throw New Runtime.InteropServices.COMException("There is no such object on the server." & vbCrLf, &H80072030)
                    End If
                    Dim found As IEnumerable(Of DirectoryObject) = objects.Where(Function(o) DirectoryStore.InScope(o.Dn, root.Dn, SearchScope) AndAlso parsed.Matches(o))
                    If Not String.IsNullOrEmpty(Sort.PropertyName) Then
                        If Sort.Direction = SortDirection.Descending Then
                            ' Sorts here by each object's first value, compared without case, and
                            ' objects lacking the attribute sort as empty text; the real searcher
                            ' asks the server to sort.
                            found = found.OrderByDescending(Function(o) If(o.First(Sort.PropertyName), ""), StringComparer.OrdinalIgnoreCase)
                        Else
                            found = found.OrderBy(Function(o) If(o.First(Sort.PropertyName), ""), StringComparer.OrdinalIgnoreCase)
                        End If
                    End If
                    ' With SizeLimit 0, every match is returned here, whereas Active Directory
                    ' stops a search without a PageSize at its server page limit.
                    If SizeLimit > 0 Then found = found.Take(SizeLimit)
                    Return found.Select(Function(o) New SearchResult(root, o, Load(objects, o))).ToList()
                End Function)
            Return New SearchResultCollection(results)
        End Function

        ''' <summary>The loaded attributes; msDS-ResultantPSO only when asked for by name.</summary>
        Private Function Load(ByVal objects As List(Of DirectoryObject), ByVal item As DirectoryObject) As ResultPropertyCollection
            Dim result As New ResultPropertyCollection
            Dim names As New List(Of String)
            If PropertiesToLoad.Count = 0 Then
                names.AddRange(item.Attributes.Keys)
                names.Add("distinguishedName")
            Else
                For Each name As String In PropertiesToLoad
                    names.Add(name)
                Next
            End If
            For Each name As String In names
                If String.Equals(name, DirectoryStore.PasswordAttribute, StringComparison.OrdinalIgnoreCase) Then Continue For
                If String.Equals(name, DirectoryStore.ResultantPSO, StringComparison.OrdinalIgnoreCase) Then
                    Dim pso As DirectoryObject = DirectoryStore.GetResultantPSO(objects, item)
                    If pso IsNot Nothing Then result.Add(name, New List(Of Object) From {pso.Dn})
                ElseIf item.Values(name).Count > 0 Then
                    result.Add(name, item.Values(name).ConvertAll(Function(v) DirectoryStore.Typed(name, v, False)))
                End If
            Next
            result.Add("adspath", New List(Of Object) From {SearchRoot.Prefix & item.Dn})
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SearchResult
        Private ReadOnly _root As DirectoryEntry
        Private ReadOnly _path As String
        Private ReadOnly _properties As ResultPropertyCollection

        Friend Sub New(ByVal root As DirectoryEntry, ByVal item As DirectoryObject, ByVal properties As ResultPropertyCollection)
            _root = root
            _path = root.Prefix & item.Dn
            _properties = properties
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property Properties() As ResultPropertyCollection
            Get
                Return _properties
            End Get
        End Property

        Public Function GetDirectoryEntry() As DirectoryEntry
            Return New DirectoryEntry(_path, _root.Username, _root.Password, _root.AuthenticationType)
        End Function
    End Class

    Public Class SearchResultCollection
        Inherits ReadOnlyCollection(Of SearchResult)
        Implements IDisposable

        Friend Sub New(ByVal results As IList(Of SearchResult))
            MyBase.New(results)
        End Sub

        ''' <summary>
        ''' Does nothing here; the real collection frees the unmanaged search handle it holds.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A search result's attributes, by name without case.</summary>
    Public Class ResultPropertyCollection
        Private ReadOnly _values As New Dictionary(Of String, ResultPropertyValueCollection)(StringComparer.OrdinalIgnoreCase)

        Friend Sub Add(ByVal name As String, ByVal values As List(Of Object))
            _values(name.ToLowerInvariant()) = New ResultPropertyValueCollection(values)
        End Sub

        Public Function Contains(ByVal propertyName As String) As Boolean
            Return _values.ContainsKey(propertyName)
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As ResultPropertyValueCollection
            Get
                If _values.ContainsKey(name) Then Return _values(name)
                Return New ResultPropertyValueCollection(New List(Of Object))
            End Get
        End Property
    End Class

    Public Class ResultPropertyValueCollection
        Inherits ReadOnlyCollection(Of Object)

        Friend Sub New(ByVal values As IList(Of Object))
            MyBase.New(values)
        End Sub
    End Class

End Namespace
