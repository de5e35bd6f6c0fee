' The web service intelliws.asmx, called with SOAP 1.1 envelopes as the add-in's proxy sends them.
<Collection("site")>
Public Class WebServiceTests
    ''' <summary>
    ''' Used both as the xmlns of the method element and as the prefix of the SOAPAction header.
    ''' </summary>
    Private Const Ns As String = "http://tempuri.org/EasyColl/intelliws"
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Posts the method's wrapped request (parameters as child elements) and returns the reply.</summary>
    Private Function Soap(ByVal method As String, ByVal ParamArray pairs() As String) As String
        Dim args As New Text.StringBuilder()
        ' pairs alternate name and value, so the count must be even; values are HTML-encoded so
        ' '&' or '<' keep the XML well-formed, while names go in as given.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            args.Append("<" & pairs(i) & ">" & WebUtility.HtmlEncode(pairs(i + 1)) & "</" & pairs(i) & ">")
        Next
        Dim envelope As String = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">" &
            "<soap:Body><" & method & " xmlns=""" & Ns & """>" & args.ToString() & "</" & method & "></soap:Body></soap:Envelope>"
        Dim request As New HttpRequestMessage(HttpMethod.Post, site.BaseUrl & "intelliws.asmx")
        request.Content = New StringContent(envelope, Text.Encoding.UTF8, "text/xml")
        ' SOAP 1.1 routes on the SOAPAction header, sent quoted as the namespace, a slash and the
        ' method name.
        request.Headers.Add("SOAPAction", """" & Ns & "/" & method & """")
        Using client As New HttpClient()
            ' Blocks until the reply arrives; a non-success status fails the test with the reply
            ' body, such as a SOAP fault, as the message.
            Dim response As HttpResponseMessage = client.SendAsync(request).Result
            Dim body As String = response.Content.ReadAsStringAsync().Result
            Assert.True(response.IsSuccessStatusCode, body)
            Return body
        End Using
    End Function

    <Fact>
    Public Sub GetWorkspaceListsTheSeededWorkspace()
        Dim reply As String = Soap("getWorkspace")
        Assert.Contains("<getWorkspaceResponse xmlns=""" & Ns & """>", reply)
        ' (?i) lets the rid and cname element names match in any letter case.
        Assert.Matches("(?i)<rid>1</rid><cname>General</cname>", reply)
    End Sub

    <Fact>
    Public Sub GetFoldersListsThreeLevelsOfTheWorkspaceOnly()
        ' Three nested folders go into a new workspace, plus one top folder in workspace 1 that
        ' must not be listed; each max(RID) subquery picks the row inserted by the previous
        ' statement.
        site.Sql("INSERT INTO Workspaces (cName) VALUES ('wsfolders');" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('wsTop', 0, (SELECT max(RID) FROM Workspaces));" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('wsMid', (SELECT max(RID) FROM Folders), (SELECT max(RID) FROM Workspaces));" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('wsLow', (SELECT max(RID) FROM Folders), (SELECT max(RID) FROM Workspaces));" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('wsElsewhere', 0, 1);")
        Dim reply As String = Soap("getFolders", "intrid", site.Sql("SELECT max(RID) FROM Workspaces;"))
        Dim names As New List(Of String)
        For Each m As Match In Regex.Matches(reply, "<cname>(.*?)</cname>")
            names.Add(m.Groups(1).Value)
        Next
        ' The list starts with the root '\', then gives each folder as its full path joined by
        ' backslashes, parents first; wsElsewhere is absent.
        Assert.Equal({"\", "wsTop", "wsTop\wsMid", "wsTop\wsMid\wsLow"}, names)
        ' The deepest path is paired with wsLow's own RID.
        Assert.Contains("<rid>" & site.Sql("SELECT RID FROM Folders WHERE cName = 'wsLow';") & "</rid><cname>wsTop\wsMid\wsLow", reply)
    End Sub

    ' UploadFile's user, workspace and duplicate-name checks and the file store run only after the
    ' licence check, in private members of the service: with no licence registered the refusal is all
    ' that can be reached.
    <Fact>
    Public Sub UploadFileIsNotAllowedWithoutLicence()
        ' The file bytes travel as Base64 text, the SOAP form of a byte array.
        Dim reply As String = Soap("UploadFile", "ofile", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("hello")), "strName", "wsupload.txt",
                                   "strDesc", "d", "intFolder", "0", "bAllow", "true", "intWS", "1", "strUsername", "admin", "strPassword", "admin")
        Assert.Contains("<UploadFileResult>Not allowed</UploadFileResult>", reply)
        ' The refusal stored nothing: no Files row has that name.
        Assert.Equal("0", site.Sql("SELECT count(*) FROM Files WHERE cName = 'wsupload.txt';"))
    End Sub
End Class
