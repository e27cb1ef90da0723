' Stand-in for Active Directory: LDAP search filters (RFC 4515) as the code builds them.
' &, |, !, equality, presence and * substrings, \XX escapes; names and values compared without case.
Imports System.Globalization
Imports System.Text

Namespace System.DirectoryServices

    Friend Class SearchFilter
        Private _operator As Char
        Private ReadOnly _children As New List(Of SearchFilter)
        Private _attribute As String
        Private _parts As List(Of String)

        Public Shared Function Parse(ByVal text As String) As SearchFilter
            Dim position As Integer = 0
            text = text.Trim()
            If Not text.StartsWith("(") Then text = "(" & text & ")"
            Dim result As SearchFilter = ParseItem(text, position)
            If position <> text.Length Then Throw New ArgumentException("The search filter is invalid.")
            Return result
        End Function

        Private Shared Function ParseItem(ByVal text As String, ByRef position As Integer) As SearchFilter
            If position >= text.Length OrElse text(position) <> "("c Then Throw New ArgumentException("The search filter is invalid.")
            position += 1
            Dim item As New SearchFilter
            Select Case text(position)
                Case "&"c, "|"c, "!"c
                    item._operator = text(position)
                    position += 1
                    Do While position < text.Length AndAlso text(position) = "("c
                        item._children.Add(ParseItem(text, position))
                    Loop
                Case Else
                    item._operator = "="c
                    Dim close As Integer = text.IndexOf(")"c, position)
                    If close < 0 Then Throw New ArgumentException("The search filter is invalid.")
                    Dim condition As String = text.Substring(position, close - position)
                    ' Only = is recognized, so "(n>=5)" is read as an equality test on an
                    ' attribute named "n>", where LDAP compares by ordering; ~= is not treated as
                    ' approximate either.
                    Dim equals As Integer = condition.IndexOf("="c)
                    If equals <= 0 Then Throw New ArgumentException("The search filter is invalid.")
                    item._attribute = condition.Substring(0, equals)
                    item._parts = New List(Of String)
                    For Each part As String In condition.Substring(equals + 1).Split("*"c)
                        item._parts.Add(Unescape(part))
                    Next
                    position = close
            End Select
            If position >= text.Length OrElse text(position) <> ")"c Then Throw New ArgumentException("The search filter is invalid.")
            position += 1
            Return item
        End Function

        Private Shared Function Unescape(ByVal value As String) As String
            Dim bytes As New List(Of Byte)
            Dim i As Integer = 0
            Do While i < value.Length
                If value(i) = "\"c AndAlso i + 2 < value.Length Then
                    bytes.Add(Byte.Parse(value.Substring(i + 1, 2), NumberStyles.HexNumber))
                    i += 3
                Else
                    bytes.AddRange(Encoding.UTF8.GetBytes(value(i)))
                    i += 1
                End If
            Loop
            Return Encoding.UTF8.GetString(bytes.ToArray())
        End Function

        Public Function Matches(ByVal item As DirectoryObject) As Boolean
            Select Case _operator
                Case "&"c
                    Return _children.TrueForAll(Function(c) c.Matches(item))
                Case "|"c
                    Return _children.Exists(Function(c) c.Matches(item))
                Case "!"c
                    Return Not _children(0).Matches(item)
            End Select
            Dim values As List(Of String) = item.Values(_attribute)
            If _parts.Count = 2 AndAlso _parts(0).Length = 0 AndAlso _parts(1).Length = 0 Then Return values.Count > 0
            Return values.Exists(Function(v) ValueMatches(v) OrElse (String.Equals(_attribute, "objectCategory", StringComparison.OrdinalIgnoreCase) AndAlso ValueMatches(FirstRdnValue(v))))
        End Function

        ' objectCategory=person names the category by its common name, as AD allows.
        Private Shared Function FirstRdnValue(ByVal dn As String) As String
            Dim equals As Integer = dn.IndexOf("="c)
            Dim comma As Integer = dn.IndexOf(","c)
            If equals < 0 Then Return dn
            Return dn.Substring(equals + 1, If(comma < 0, dn.Length, comma) - equals - 1)
        End Function

        Private Function ValueMatches(ByVal value As String) As Boolean
            Dim comparison As StringComparison = StringComparison.OrdinalIgnoreCase
            ' Every value is compared without case, whereas LDAP applies each attribute's own
            ' matching rule, under which case-exact and binary values are case-sensitive.
            If _parts.Count = 1 Then Return String.Equals(value, _parts(0), comparison)
            If Not value.StartsWith(_parts(0), comparison) Then Return False
            Dim position As Integer = _parts(0).Length
            For i As Integer = 1 To _parts.Count - 2
                Dim found As Integer = value.IndexOf(_parts(i), position, comparison)
                If found < 0 Then Return False
                position = found + _parts(i).Length
            Next
            Dim last As String = _parts(_parts.Count - 1)
            Return value.Length - position >= last.Length AndAlso value.EndsWith(last, comparison)
        End Function
    End Class

End Namespace
