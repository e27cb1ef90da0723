Imports System.Net

''' <summary>
''' A small browser for the tests: keeps cookies, follows redirects and posts a WebForms page's form
''' with the fields a browser would send.
''' </summary>
Public Class Browser
    ''' <summary>
    ''' One client per Browser keeps one CookieContainer, so the session and sign-in cookies set by
    ''' one response go with every later Open, Submit and PostBack call.
    ''' </summary>
    Private ReadOnly _client As HttpClient
    ''' <summary>
    ''' Html and Url always describe the last response; Post reads the form's fields from Html and
    ''' resolves its action against Url, so Open or SignIn must come before Submit or PostBack.
    ''' </summary>
    Public Property Html As String
    Public Property Url As Uri

    ''' <summary>Without followRedirects, Html is the body of a redirect response itself.</summary>
    Public Sub New(Optional ByVal followRedirects As Boolean = True)
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = followRedirects})
    End Sub

    Public Function Open(ByVal path As String) As String
        ' The path is resolved against SiteFixture.BaseUri, so tests pass relative paths such as
        ' "login.aspx"; .Result blocks until the response has arrived.
        Return Load(_client.GetAsync(New Uri(SiteFixture.BaseUri, path)).Result)
    End Function

    Public Function SignIn(ByVal user As String, ByVal password As String) As String
        ' The login page is fetched first so that the post carries that page's own hidden fields,
        ' such as its view state, which Post collects from Html.
        Open("login.aspx")
        Return Submit("btnLogin", "txtUserID", user, "txtPassword", password)
    End Function

    ''' <summary>Clicks the named button; fields are pairs of a control's ID and its new value (Nothing: not sent).</summary>
    Public Function Submit(ByVal button As String, ByVal ParamArray fields() As String) As String
        Return Post(button, Nothing, fields)
    End Function

    ''' <summary>Raises the postback of the named control, as an AutoPostBack control or link does.</summary>
    Public Function PostBack(ByVal target As String, ByVal ParamArray fields() As String) As String
        Return Post(Nothing, target, fields)
    End Function

    Private Function Post(ByVal button As String, ByVal target As String, ByVal fields() As String) As String
        Dim values As New Dictionary(Of String, String)
        ' Button inputs are skipped here because only the clicked button is sent, below; a checked
        ' box or radio without a value sends "on", as browsers do, and hidden and text inputs send
        ' their value or "". Only the disabled="disabled" spelling marks a control as disabled.
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim name As String = Attribute(input.Value, "name")
            Dim type As String = If(Attribute(input.Value, "type"), "text").ToLowerInvariant()
            If name Is Nothing OrElse input.Value.Contains("disabled=""disabled""") Then Continue For
            Select Case type
                Case "submit", "image", "button", "reset"
                Case "checkbox", "radio"
                    If input.Value.Contains("checked=""checked""") Then values(name) = If(Attribute(input.Value, "value"), "on")
                Case Else
                    values(name) = If(Attribute(input.Value, "value"), "")
            End Select
        Next
        For Each selectList As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name As String = Attribute(selectList.Groups(1).Value, "name")
            If selectList.Groups(1).Value.Contains("disabled=""disabled""") Then Continue For
            Dim options As MatchCollection = Regex.Matches(selectList.Groups(2).Value, "<option\b[^>]*>", RegexOptions.IgnoreCase)
            For Each item As Match In options
                ' The last selected option wins; a drop-down with none selected sends its first
                ' option, but a list with a size attribute sends nothing.
                If item.Value.Contains("selected=""selected""") Then values(name) = Attribute(item.Value, "value")
            Next
            If Not values.ContainsKey(name) AndAlso options.Count > 0 AndAlso Attribute(selectList.Groups(1).Value, "size") Is Nothing Then values(name) = Attribute(options(0).Value, "value")
        Next
        ' Fields come in pairs of ID and value, so an odd count throws on fields(i + 1); each ID
        ' is turned into its rendered name, and a Nothing value removes the field, which is how a
        ' test unchecks a box.
        For i As Integer = 0 To fields.Length - 1 Step 2
            values(FullName(fields(i))) = fields(i + 1)
            If fields(i + 1) Is Nothing Then values.Remove(FullName(fields(i)))
        Next
        ' This overwrites the __EVENTTARGET hidden field read from the page, as the page's
        ' __doPostBack script would.
        If target IsNot Nothing Then values("__EVENTTARGET") = FullName(target)
        If button IsNot Nothing Then
            Dim name As String = FullName(button)
            ' An image button sends the click point as name.x and name.y instead of its name; the
            ' pattern needs type right before name in the tag.
            If Regex.IsMatch(Html, "type=""image"" name=""" & Regex.Escape(name) & """") Then
                values(name & ".x") = "1"
                values(name & ".y") = "1"
            Else
                values(name) = "1"
            End If
        End If
        Dim body As New System.Text.StringBuilder
        ' The body ends with a stray "&", which form decoding ignores.
        For Each pair As KeyValuePair(Of String, String) In values
            body.Append(WebUtility.UrlEncode(pair.Key)).Append("="c).Append(WebUtility.UrlEncode(pair.Value)).Append("&"c)
        Next
        ' The first form in the page is posted, its action resolved against the current page's
        ' URI.
        Dim action As String = Attribute(Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase).Value, "action")
        Dim content As New StringContent(body.ToString(), System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")
        Return Load(_client.PostAsync(New Uri(Url, action), content).Result)
    End Function

    ''' <summary>The name attribute of the control whose name ends with the given ID.</summary>
    Private Function FullName(ByVal id As String) As String
        ' The ID may carry a naming-container prefix ending in "$", taken from a name attribute or
        ' from the HTML-encoded argument of a __doPostBack call, so "btnSave" finds
        ' "ctl00$Main$btnSave"; the first match in the page wins.
        Dim found As Match = Regex.Match(Html, "(?:name=""|__doPostBack\(&#39;)((?:[^""&]*\$)?" & Regex.Escape(id) & ")(?:""|&#39;)")
        If Not found.Success Then Throw New ArgumentException("No control " & id & " on " & Url.ToString())
        Return found.Groups(1).Value
    End Function

    ''' <summary>The text of the element whose ID ends with the given one.</summary>
    Public Function Text(ByVal id As String) As String
        ' The id must follow the tag name directly; a prefix ending in "_" is allowed, so
        ' "lblMessage" finds "Main_lblMessage". The inner HTML is cut at the first matching close
        ' tag, so a nested element of the same tag ends it early.
        Dim found As Match = Regex.Match(Html, "<(\w+) id=""([^""]*_)?" & Regex.Escape(id) & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(3).Value), Nothing)
    End Function

    ''' <summary>The attribute of the tag whose ID ends with the given one.</summary>
    Public Function TagAttribute(ByVal id As String, ByVal name As String) As String
        ' When no tag matches, Attribute gets an empty string and so returns Nothing.
        Return Attribute(Regex.Match(Html, "<\w+ [^>]*id=""([^""]*_)?" & Regex.Escape(id) & """[^>]*>").Value, name)
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' Only double-quoted values are read, and the name is put into the pattern unescaped.
        Dim found As Match = Regex.Match(tag, "\b" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    Private Function Load(ByVal response As HttpResponseMessage) As String
        ' After any redirects were followed, the request message names the final URI, so Url is
        ' the page actually shown.
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function
End Class
