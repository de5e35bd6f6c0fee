' Register, forgotten password, the frames after login with the folder tree, and the user profile.
<Collection("site")>
Public Class AccountTests
    ''' <summary>
    ''' The "site" collection shares one running site and database among these tests, so each test
    ''' works on its own email and folder names (reg1, forgot1, frames1, profile1) to keep its rows
    ''' apart from the others'.
    ''' </summary>
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>
    ''' Uses a fresh Browser with no login to fill in Register.aspx for workspace 1 with password
    ''' "pw", and returns the HTML that the submit answers with.
    ''' </summary>
    Private Function Register(ByVal email As String) As String
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("Register.aspx")
        Return b.Submit("txtfname", "Reg", "txtlname", "Ister", "txtemail", email, "selworkspace", "1",
                        "txtpwd", "pw", "txtrepwd", "pw", "btnsubmit", "Register")
    End Function

    <Fact>
    Public Sub RegisterMakesPendingAccountAndRefusesSameEmail()
        Assert.Contains("Account Created Successfully", Register("reg1@example.org"))
        ' The new account is stored as status 1, with the chosen workspace "1" kept as "1;" and
        ' the password as typed, which gives "1|1;|pw".
        Assert.Equal("1|1;|pw", site.Sql("SELECT kStatus || '|' || cWorkspaces || '|' || cPwd FROM Users WHERE cEmail = 'reg1@example.org';"))
        Assert.Contains("A User with same Email ID already exists.", Register("reg1@example.org"))
        ' The refused second attempt must leave exactly one row for the address.
        Assert.Equal("1", site.Sql("SELECT count(*) FROM Users WHERE cEmail = 'reg1@example.org';"))
    End Sub

    <Fact>
    Public Sub ForgottenPasswordIsMailedAndUnknownAddressRefused()
        Dim email As String = LoginTests.AddUser(site, "forgot1")
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("ForgetPass.aspx")
        Assert.Contains("Password is sent to your email account successfully", b.Submit("txtemailid", email, "btnsubmit", "Send password"))
        ' The test fails if WaitFor gives Nothing. The mail found must carry the password that
        ' LoginTests.AddUser set, "pw".
        Dim mail As String = site.Mail.WaitFor("Login ID: " & email)
        Assert.NotNull(mail)
        Assert.Contains("Password: pw", mail)
        Assert.Contains("No matching email address found, please try again!", b.Submit("txtemailid", "nobody1@example.org", "btnsubmit", "Send password"))
    End Sub

    <Fact>
    Public Sub FramesShowHeaderAndTreeOpensFolderInMainFrame()
        Dim email As String = LoginTests.AddUser(site, "frames1")
        Dim uid As String = site.Sql("SELECT RID FROM Users WHERE cEmail = '" & email & "';")
        ' Adds TreeTop1 at the root (kParent 0) and TreeSub1 under it, whose parent is looked up
        ' by name. 'Tree & Top2' checks that the tree HTML-encodes node text, as ">Tree &amp;
        ' Top2<" shows.
        site.Sql("INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('TreeTop1', 0, 1);" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('TreeSub1', (SELECT RID FROM Folders WHERE cName = 'TreeTop1'), 1);" &
                 "INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('Tree & Top2', 0, 1);")
        Dim sub1 As String = site.Sql("SELECT RID FROM Folders WHERE cName = 'TreeSub1';")
        Dim b As Browser = LoginTests.LogIn(site, email, "pw")
        ' Login lands on the index.aspx frameset, whose main frame starts at ListFiles.aspx.
        Assert.EndsWith("/index.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("<frame name=""mainframe"" src=""ListFiles.aspx"">", b.Html)
        Dim top As String = b.GetPage("Top.aspx")
        ' The header links the user's name, "frames1 Tester" (AddUser's name plus surname Tester),
        ' to their profile by RID.
        Assert.Contains("href=""UserProfile.aspx?userid=" & uid & """>frames1 Tester</a>", top)
        Assert.Contains(">General</span>", top)
        Assert.Contains("<a href=""Logout.aspx"" target=""_top"">", top)
        Dim tree As String = b.GetPage("Left.aspx")
        Assert.Contains("TreeTop1", tree)
        Assert.Contains("TreeSub1", tree)
        Assert.Contains(">Tree &amp; Top2<", tree)
        ' No jumpToSource script appears before a node is chosen. Posting back to tvmec with
        ' TreeSub1's RID as the argument acts as a click on that node, and the answer must open
        ' that folder.
        Assert.DoesNotContain("jumpToSource('", tree)
        Assert.Contains("<script>jumpToSource('" & sub1 & "');</script>", b.PostBack("tvmec", sub1))
        Assert.Contains("TreeSub1", b.Html)
        ' The toolbar's new-folder button (hosted in Main.aspx) goes to CreateFolder.aspx.
        b.GetPage("Main.aspx")
        Try
            ' An HttpRequestException from the click is ignored, so only the address the browser
            ' ends at is checked.
            b.ClickImage("toolbar1$newfr")
        Catch ex As HttpRequestException
        End Try
        Assert.EndsWith("/CreateFolder.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub ProfileSavesNamesAndChangesPasswordAfterItsChecks()
        Dim email As String = LoginTests.AddUser(site, "profile1")
        Dim uid As String = site.Sql("SELECT RID FROM Users WHERE cEmail = '" & email & "';")
        Dim b As Browser = LoginTests.LogIn(site, email, "pw")
        b.GetPage("UserProfile.aspx?userid=" & uid)
        ' The old-password box starts disabled, and saving only the first name leaves the password
        ' "pw" in place.
        Assert.Matches("<input[^>]*name=""txtoldpwd""[^>]*disabled", b.Html)
        Assert.Contains("Profile updated successfully", b.Submit("txtfname", "Renamed", "btnsave", "Save"))
        Assert.Equal("Renamed|Tester|pw", site.Sql("SELECT cFirstName || '|' || cLastName || '|' || cPwd FROM Users WHERE RID = " & uid & ";"))
        ' Ticking chkpwd posts back and enables the password fields.
        b.Submit("chkpwd", "on")
        Assert.DoesNotMatch("<input[^>]*name=""txtoldpwd""[^>]*disabled", b.Html)
        ' Each row holds the old password, the new one, the confirmation and the message expected.
        ' After all three refusals the stored password must still be "pw".
        Dim refusals(,) As String = {{"", "", "", "Password fields can not be left blank."},
                                     {"bad", "new1", "new1", "Your old password is incorrect."},
                                     {"pw", "new1", "new2", "Your new password does not match with confirm password."}}
        For i As Integer = 0 To 2
            Assert.Contains(refusals(i, 3), b.Submit("txtoldpwd", refusals(i, 0), "txtnewpwd", refusals(i, 1), "txtconfpwd", refusals(i, 2), "btnsave", "Save"))
        Next
        Assert.Equal("pw", site.Sql("SELECT cPwd FROM Users WHERE RID = " & uid & ";"))
        Assert.Contains("Profile updated successfully", b.Submit("txtoldpwd", "pw", "txtnewpwd", "new1", "txtconfpwd", "new1", "btnsave", "Save"))
        ' the page's view state, which goes to the browser, holds no password
        Dim state As String = Regex.Match(b.GetPage("UserProfile.aspx?userid=" & uid), "name=""__VIEWSTATE""[^>]*value=""([^""]+)""").Groups(1).Value
        Assert.DoesNotContain("new1", Text.Encoding.UTF8.GetString(Convert.FromBase64String(state)))
        Assert.EndsWith("/index.aspx", LoginTests.LogIn(site, email, "new1").Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        ' After the change only the new password logs in, and the old one sends the browser back
        ' to login.aspx.
        Assert.EndsWith("/login.aspx", LoginTests.LogIn(site, email, "pw").Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub
End Class
