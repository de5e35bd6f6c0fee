''' <summary>
''' Checks the comment list and the document e-mail page against a file seeded straight into the
''' database and the data folder. AddFile writes a Files row in the root folder of workspace 1 and,
''' for each content array, an upload row in FileHistory plus the bytes under
''' files/General/&lt;id&gt;_&lt;date&gt;&lt;time&gt;. For example, file 42 version 2 goes into
''' 42_20261215093012. Rows scrapes the three plain cells of each listed comment, and the tests
''' compare them with the stored rows and with the captured mail.
''' </summary>
<Collection("site")>
Public Class CommentsTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Seeds a file in the root folder of workspace General, one uploaded version (stored before 10:00)
    ''' per content given, and returns its id.</summary>
    Private Function AddFile(ByVal name As String, ByVal email As String, ByVal ParamArray versions()() As Byte) As String
        ' Status 8 is the unlocked state that the lock test in FilesTests returns to.
        site.Sql("INSERT INTO Files (cName, cDesc, kFolder, kStatus, kWorkspace) VALUES ('" & name & "', '', 0, 8, 1);")
        Dim id As String = site.Sql("SELECT max(RID) FROM Files;")
        For v As Integer = 1 To versions.Length
            ' For version v the time is "09301" & v, so 093011 for v = 1 and 093012 for v = 2; the
            ' time stays six digits only while v is a single digit.
            Dim stamp As String = "20261215" & "09301" & v
            ' Action 1 is an upload; FilesTests counts uploads the same way.
            site.Sql("INSERT INTO FileHistory (kFiles, iVer, kUsers, kAction, iDate, iTime) VALUES (" & id & ", " & v &
                     ", (SELECT RID FROM Users WHERE cEmail = '" & email & "'), 1, '20261215', '09301" & v & "');")
            Dim folder As String = Path.Combine(site.DataDir, "files", "General", id & "_" & stamp)
            Directory.CreateDirectory(folder)
            File.WriteAllBytes(Path.Combine(folder, name), versions(v - 1))
        Next
        Return id
    End Function

    Private Shared Function Rows(ByVal html As String) As MatchCollection
        ' This matches only cells without nested tags; the groups are message, date and author.
        Return Regex.Matches(html, "<td>([^<]*)</td><td>([^<]*)</td><td>([^<]*)</td>")
    End Function

    <Fact>
    Public Sub TwoPostedCommentsShowNewestFirstOnTheLatestVersion()
        Dim email As String = LoginTests.AddUser(site, "comm1")
        ' Two one-byte versions; Ver=0 is expected to open the latest one, which the stored iVer =
        ' 2 confirms below.
        Dim id As String = AddFile("comm1.txt", email, {1}, {2})
        ' This comment on version 1 must not show on version 2 and must be the only one on Ver=1.
        site.Sql("INSERT INTO Comments (cMessage, kFile, iVer, kUsers, iDate, iTime) VALUES ('on version one', " & id & ", 1, 1, '20261214', '080506');")
        Dim b As Browser = LoginTests.LogIn(site, email, "pw")
        b.GetPage("ListComments.aspx?FileID=" & id & "&Ver=0")
        For Each message As String In {"first note", "second & last note"}
            b.Submit("btnpost", "Post Comment")
            ' The comment form is only checked for its submitForm() hook, because Submit posts the
            ' form without running script.
            Assert.Contains("return submitForm();", b.Html)
            b.Submit("txtmsg", message, "btnsubmit", "Post")
        Next
        Dim listed As MatchCollection = Rows(b.Html)
        ' The newest comment is listed first, and the & is HTML-encoded.
        Assert.Equal({"second &amp; last note", "first note"}, listed.Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        ' Each value is version, date and time concatenated; for example "2", "20240105" and
        ' "093000" give "220240105093000", displayed as 05/01/2024 09:30:00.
        Dim stored() As String = site.Sql("SELECT iVer || iDate || iTime FROM Comments WHERE kFile = " & id & " AND iVer = 2 ORDER BY RID DESC;").Split({vbLf}, StringSplitOptions.None)
        For i As Integer = 0 To 1
            Dim s As String = stored(i)
            ' A length of 15 shows the time was stored zero-padded to six digits.
            Assert.Equal(15, s.Length)
            Assert.Equal(s.Substring(7, 2) & "/" & s.Substring(5, 2) & "/" & s.Substring(1, 4) & " " & s.Substring(9, 2) & ":" & s.Substring(11, 2) & ":" & s.Substring(13, 2), listed(i).Groups(2).Value)
            Assert.Equal("comm1 Tester", listed(i).Groups(3).Value)
        Next
        b.GetPage("ListComments.aspx?FileID=" & id & "&Ver=1")
        Assert.Equal("on version one|14/12/2026 08:05:06|System Administrator", String.Join("|", Rows(b.Html).Cast(Of Match).Select(Function(m) m.Groups(1).Value & "|" & m.Groups(2).Value & "|" & m.Groups(3).Value)))
    End Sub

    <Fact>
    Public Sub MailedDocumentArrivesWithTheFileAttachedAndIsLogged()
        Dim email As String = LoginTests.AddUser(site, "mail1")
        ' 300 bytes run through every value from 0 to 255 and then 0 to 43, so any mangling of the
        ' attachment shows.
        Dim bytes() As Byte = Enumerable.Range(0, 300).Select(Function(i) CByte(i Mod 256)).ToArray()
        Dim id As String = AddFile("mail1.bin", email, bytes)
        Dim b As Browser = LoginTests.LogIn(site, email, "pw")
        b.GetPage("EmailDoc.aspx?FileID=" & id & "&Ver=0")
        b.Submit("txtemailto", "to.mail1@example.org", "txtsub", "Document mail1", "txtmsg", "see attached", "btnsubmit", "Send")
        Assert.Contains("Email sent successfully", b.Html)
        Dim mail As String = site.Mail.WaitFor("Subject: Document mail1")
        Assert.NotNull(mail)
        Assert.Contains("From: <mail1@example.org>", mail)
        Dim part As String = mail.Replace(vbCr, "").Split({"filename=""mail1.bin"""}, StringSplitOptions.None)(1)
        ' The encoded body starts after the blank line that ends the part's headers and stops at
        ' the next "--" boundary; FromBase64String skips the line breaks in between.
        part = part.Substring(part.IndexOf(vbLf & vbLf)).Split({"--"}, StringSplitOptions.None)(0)
        Assert.Equal(bytes, Convert.FromBase64String(part))
        ' Action 7 records the mailing, with version 1, the sender's RID and a six-digit time.
        Assert.Equal("1|" & site.Sql("SELECT RID FROM Users WHERE cEmail = '" & email & "';") & "|6",
                     site.Sql("SELECT iVer || '|' || kUsers || '|' || length(iTime) FROM FileHistory WHERE kFiles = " & id & " AND kAction = 7;"))
    End Sub
End Class
