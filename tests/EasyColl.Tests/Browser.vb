' A small browser for the tests: keeps cookies, follows redirects, and submits a page's form with the
' values a browser would send (hidden fields, text boxes, ticked boxes, selected options, text areas).
Public Class Browser
    ''' <summary>
    ''' The handler's CookieContainer carries the session cookie from one request to the next, and
    ''' HttpClientHandler follows redirects by default.
    ''' </summary>
    Private ReadOnly client As HttpClient
    ''' <summary>
    ''' This is the final address of the last response, after redirects, and both GetPage and form
    ''' actions resolve relative addresses against it.
    ''' </summary>
    Public Url As Uri
    Public Html As String = ""
    ''' <summary>
    ''' These are the raw body bytes of the last response, used to compare downloads byte for byte.
    ''' </summary>
    Public Bytes As Byte()

    Public Sub New(ByVal baseUrl As String)
        Dim handler As New HttpClientHandler()
        handler.CookieContainer = New CookieContainer()
        client = New HttpClient(handler)
        client.Timeout = TimeSpan.FromSeconds(60)
        ' Until the first request, relative addresses resolve against the base URL.
        Url = New Uri(baseUrl)
    End Sub

    Public Function GetPage(ByVal address As String) As String
        ' For example, from /administrator/userlist.aspx, "userdetail.aspx?RID=5" becomes
        ' /administrator/userdetail.aspx?RID=5.
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(Url, address)))
    End Function

    ''' <summary>Submits the current page's form with the given name/value pairs added or replaced
    ''' (a Nothing value leaves the field out); a file field is given as a FileContent.</summary>
    Public Function Submit(ByVal ParamArray pairs() As Object) As String
        Dim fields As New List(Of KeyValuePair(Of String, Object))
        ' Singleline lets a select or textarea span lines, and the lazy .*? stops each match at
        ' its own closing tag.
        For Each m As Match In Regex.Matches(Html, "<input\b[^>]*>|<select\b.*?</select>|<textarea\b.*?</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim tag As String = m.Value
            Dim name As String = Attr(tag, "name")
            If name Is Nothing Then Continue For
            ' A missing type attribute counts as a text box, as it does in browsers.
            Dim type As String = If(Attr(tag, "type"), "text").ToLower()
            If tag.StartsWith("<select", StringComparison.OrdinalIgnoreCase) Then
                Dim opt As Match = Regex.Match(tag, "<option[^>]*selected[^>]*>", RegexOptions.IgnoreCase)
                ' Without a selected option, the first option is posted, as a browser would.
                If Not opt.Success Then opt = Regex.Match(tag, "<option[^>]*>", RegexOptions.IgnoreCase)
                If opt.Success Then fields.Add(New KeyValuePair(Of String, Object)(name, Attr(opt.Value, "value")))
            ElseIf tag.StartsWith("<textarea", StringComparison.OrdinalIgnoreCase) Then
                ' The inner text is found by stripping the opening and closing tags, then entities
                ' are decoded.
                fields.Add(New KeyValuePair(Of String, Object)(name, WebUtility.HtmlDecode(Regex.Replace(tag, "^<textarea[^>]*>|</textarea>$", ""))))
            ElseIf type = "checkbox" OrElse type = "radio" Then
                ' Ticked boxes only, with "on" as the value when none is given, as browsers send.
                If Regex.IsMatch(tag, "\schecked", RegexOptions.IgnoreCase) Then fields.Add(New KeyValuePair(Of String, Object)(name, If(Attr(tag, "value"), "on")))
            ElseIf type <> "submit" AndAlso type <> "image" AndAlso type <> "button" AndAlso type <> "file" Then
                fields.Add(New KeyValuePair(Of String, Object)(name, If(Attr(tag, "value"), "")))
            End If
        Next
        ' Pairs alternate name and value, so an odd count fails when pairs(i + 1) is read.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            Dim key As String = CStr(pairs(i))
            ' Every scraped field of that name is dropped, so a single given value replaces all
            ' ticked boxes of the name, and a Nothing value only removes them.
            fields.RemoveAll(Function(f) f.Key = key)
            If pairs(i + 1) IsNot Nothing Then fields.Add(New KeyValuePair(Of String, Object)(key, pairs(i + 1)))
        Next
        ' Only the first form tag is read.
        Dim form As Match = Regex.Match(Html, "<form\b[^>]*>", RegexOptions.IgnoreCase)
        ' Without an action, the form posts back to the current Url; decoding turns &amp; in the
        ' action into &.
        Dim action As String = WebUtility.HtmlDecode(If(Attr(form.Value, "action"), Url.ToString()))
        Dim request As New HttpRequestMessage(HttpMethod.Post, New Uri(Url, action))
        ' The form is sent as multipart whenever its tag mentions multipart, as enctype does.
        If Regex.IsMatch(form.Value, "multipart", RegexOptions.IgnoreCase) Then
            Dim body As New MultipartFormDataContent()
            For Each f As KeyValuePair(Of String, Object) In fields
                If TypeOf f.Value Is FileContent Then
                    Dim file As FileContent = f.Value
                    body.Add(New ByteArrayContent(file.Bytes), f.Key, file.Name)
                Else
                    body.Add(New StringContent(CStr(f.Value)), f.Key)
                End If
            Next
            request.Content = body
        Else
            request.Content = New FormUrlEncodedContent(fields.Select(Function(f) New KeyValuePair(Of String, String)(f.Key, CStr(f.Value))))
        End If
        Return Send(request)
    End Function

    ''' <summary>Clicks an image button (posts its x and y).</summary>
    Public Function ClickImage(ByVal id As String, ByVal ParamArray pairs() As Object) As String
        ' ASP.NET treats an image button as clicked when id.x and id.y are posted; the caller's
        ' pairs come first and the coordinates are added after them.
        Return Submit(pairs.Concat(New Object() {id & ".x", "5", id & ".y", "5"}).ToArray())
    End Function

    ''' <summary>Raises a postback like a link button's __doPostBack.</summary>
    Public Function PostBack(ByVal target As String, Optional ByVal argument As String = "") As String
        ' These names replace the hidden __EVENTTARGET and __EVENTARGUMENT fields scraped from the
        ' page.
        Return Submit("__EVENTTARGET", target, "__EVENTARGUMENT", argument)
    End Function

    Public Function Download(ByVal request As HttpRequestMessage) As Byte()
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        ' Unlike Send, this leaves Url, Html and Bytes unchanged and does not check the status
        ' code.
        Return response.Content.ReadAsByteArrayAsync().Result
    End Function

    Private Function Send(ByVal request As HttpRequestMessage) As String
        Dim response As HttpResponseMessage = client.SendAsync(request).Result
        ' The request message held by the response carries the final URI after redirects.
        Url = response.RequestMessage.RequestUri
        Bytes = response.Content.ReadAsByteArrayAsync().Result
        Html = response.Content.ReadAsStringAsync().Result
        ' The state is stored before the throw, so a caller that catches the exception can still
        ' read Url and Html.
        If response.StatusCode <> HttpStatusCode.OK Then Throw New HttpRequestException(CInt(response.StatusCode) & " " & Url.ToString() & vbLf & Html)
        Return Html
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        ' The leading \s keeps "name" from matching inside longer attributes such as "username".
        ' Only one of the double-quoted, single-quoted or bare groups is filled, so joining all
        ' three yields that value.
        Dim m As Match = Regex.Match(tag, "\s" & name & "\s*=\s*(""([^""]*)""|'([^']*)'|([^\s>]+))", RegexOptions.IgnoreCase)
        If Not m.Success Then Return Nothing
        Return WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
    End Function
End Class

''' <summary>
''' A file field's value: Name is sent as the part's filename, and Bytes as its content.
''' </summary>
Public Class FileContent
    Public Name As String
    Public Bytes As Byte()

    Public Sub New(ByVal name As String, ByVal bytes As Byte())
        Me.Name = name
        Me.Bytes = bytes
    End Sub
End Class
