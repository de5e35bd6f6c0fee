''' <summary>
''' Drives the administrator pages of the running site through Browser sessions and checks each
''' outcome in the returned HTML, in the database through site.Sql and, where mail is sent, through
''' site.Mail.WaitFor. Classes in the "site" collection share the one SiteFixture passed to the
''' constructor, so tests give the users and workspaces they create distinct names (an AddUser
''' prefix or a GUID fragment). Admin signs in as admin/admin, and Rid turns an e-mail into the RID
''' that userdetail.aspx takes. A Browser keeps its page between calls: Submit posts the form of the
''' page the previous GetPage or Submit left in Html, so each Submit follows the page that holds the
''' button it names.
''' </summary>
<Collection("site")>
Public Class AdminTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    Private Function Admin() As Browser
        ' The admin lands on /administrator/userlist.aspx, as LoginTests asserts, and GetPage
        ' resolves relative addresses such as userdetail.aspx against that page, so they reach
        ' pages inside administrator/.
        Return LoginTests.LogIn(site, "admin", "admin")
    End Function

    Private Function Rid(ByVal email As String) As String
        ' The tests expect an empty string when no user row matches, which
        ' RejectingDeletesTheAccount checks once the row has been deleted.
        Return site.Sql("SELECT RID FROM Users WHERE cEmail = '" & email & "';")
    End Function

    ''' <summary>Logs a user in; a user lands in index.aspx (the frames), whose rendering is not tested here.</summary>
    Private Function UserLogIn(ByVal email As String) As Browser
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("login.aspx")
        ' Record.Exception swallows the HttpRequestException that Send throws on a non-200
        ' response, but Send has already stored the final Url, so callers can still assert that
        ' the user reached /index.aspx.
        Record.Exception(Function() b.Submit("usrname", email, "pass", "pw", "cmbWS", "1", "btnsubmit", "Login"))
        Return b
    End Function

    <Fact>
    Public Sub PendingUserIsAuthorisedMailedAndLogsIn()
        ' Status 1 seeds the account as pending, which is why it shows in the admin's list until
        ' it is authorised.
        Dim email As String = LoginTests.AddUser(site, "adm1", 1)
        Dim b As Browser = Admin()
        Assert.Contains(email, b.Html)
        b.GetPage("userdetail.aspx?RID=" & Rid(email))
        b.Submit("btnaut", "Authorise")
        Assert.EndsWith("/UserList.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.DoesNotContain(email, b.Html)
        ' The test expects WaitFor to return the captured message that mentions the address, or
        ' Nothing if none arrives, hence the NotNull check.
        Dim mail As String = site.Mail.WaitFor(email)
        Assert.NotNull(mail)
        Assert.Contains("Account activation", mail)
        Assert.EndsWith("/index.aspx", UserLogIn(email).Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub BlockedUserIsRefusedThenUnblocked()
        Dim email As String = LoginTests.AddUser(site, "adm2")
        Dim b As Browser = Admin()
        b.GetPage("userdetail.aspx?RID=" & Rid(email))
        b.Submit("btnblock", "Block")
        Assert.Contains(email, b.GetPage("blockedusers.aspx"))
        Assert.Contains("Invalid Credentials!", LoginTests.LogIn(site, email, "pw").Html)
        ' The detail page is loaded again because Html now holds blockedusers.aspx, and Submit
        ' only posts the form of the current page.
        b.GetPage("userdetail.aspx?RID=" & Rid(email))
        b.Submit("btnUnblock", "Unblock")
        Assert.DoesNotContain(email, b.Html)
        ' After unblocking, the account is expected among the authorised users on
        ' authenticated.aspx.
        Assert.Contains(email, b.GetPage("authenticated.aspx"))
        Assert.EndsWith("/index.aspx", UserLogIn(email).Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub PermissionsAndWorkspacesSavedShowAgain()
        Dim email As String = LoginTests.AddUser(site, "adm3", 2, "1")
        Dim b As Browser = Admin()
        Dim page As String = "userdetail.aspx?RID=" & Rid(email)
        ' saved without any permission, the user still loads with its workspace
        b.GetPage(page)
        b.Submit("txtfname", "Renamed", "selworkspace", "1", "btnsave", "Save")
        ' The pattern expects selected to come before value inside the option tag.
        Assert.Matches("<option[^>]*selected[^>]*value=""1""", b.GetPage(page))
        ' Passing chkcf and chkdfl replaces any values scraped for those names, while other ticked
        ' boxes on the page are still posted; the stored "2;6" shows only these two were on.
        b.Submit("chkcf", "2", "chkdfl", "6", "btnsave", "Save")
        ' The page is reloaded so the checked states below come from the stored row, not from the
        ' page returned by the post.
        b.GetPage(page)
        ' The three columns are expected joined by "|", and cWorkspaces changes from the seeded
        ' '1;' to the "1" chosen in selworkspace.
        Assert.Equal("Renamed|2;6|1", site.Sql("SELECT cFirstName, cPermissions, cWorkspaces FROM Users WHERE cEmail = '" & email & "';"))
        Assert.Matches("id=""chkcf""[^>]*checked", b.Html)
        Assert.Matches("id=""chkdfl""[^>]*checked", b.Html)
        Assert.DoesNotMatch("id=""chkmf""[^>]*checked", b.Html)
    End Sub

    <Fact>
    Public Sub RejectingDeletesTheAccount()
        Dim email As String = LoginTests.AddUser(site, "adm4", 1)
        Dim b As Browser = Admin()
        b.GetPage("userdetail.aspx?RID=" & Rid(email))
        b.Submit("btnreject", "Reject")
        Assert.EndsWith("/UserList.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Equal("", Rid(email))
    End Sub

    <Fact>
    Public Sub WorkspaceIsCreatedOnceAndOnlyAnEmptyOneDeleted()
        ' Eight hex characters of a new GUID keep the name unique across runs, because a reused
        ' name would hit the duplicate check tested below.
        Dim name As String = "Ws" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim b As Browser = Admin()
        b.GetPage("createworkspace.aspx")
        b.Submit("txtname", name, "txtDesc", "made by a test", "btnCreate", "Create")
        Assert.EndsWith("/listworkspace.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains(name, b.Html)
        b.GetPage("createworkspace.aspx")
        Assert.Contains("A workspace already exist with same name", b.Submit("txtname", name, "btnCreate", "Create"))
        Dim id As String = site.Sql("SELECT RID FROM Workspaces WHERE cName = '" & name & "';")
        ' last_insert_rowid() ties the file to the workspace inserted just before it in the same
        ' call, so that workspace is not empty (folder 0, status 8).
        site.Sql("INSERT INTO Workspaces (cName) VALUES ('" & name & "full');" &
                 "INSERT INTO Files (cName, kFolder, kStatus, kWorkspace) VALUES ('a.txt', 0, 8, last_insert_rowid());")
        Dim full As String = site.Sql("SELECT RID FROM Workspaces WHERE cName = '" & name & "full';")
        Dim list As String = b.GetPage("ListWorkspace.aspx")
        ' The literal "&key=" after the RID keeps the match exact: a rid of 1 cannot match the
        ' link for 12.
        Dim deleteLink = Function(rid As String) Regex.Match(list, "ListWorkspace.aspx\?delrid=" & rid & "&key=\w+").Value
        ' a delete link made elsewhere carries no key of the admin's session
        b.GetPage("ListWorkspace.aspx?delrid=" & id)
        ' A count still at 1 proves the keyless request deleted nothing.
        Assert.Equal("1", site.Sql("SELECT count(*) FROM Workspaces WHERE RID = " & id & ";"))
        Assert.Contains("Workspace cannot be deleted. Workspace is not empty.", b.GetPage(deleteLink(full)))
        b.GetPage(deleteLink(id))
        ' Each statement's result comes back on its own line; replacing line feeds gives "0|1",
        ' meaning the empty workspace is gone and the full one stays.
        Assert.Equal("0|1", site.Sql("SELECT count(*) FROM Workspaces WHERE RID = " & id & "; SELECT count(*) FROM Workspaces WHERE RID = " & full & ";").Replace(vbLf, "|"))
    End Sub

    <Fact>
    Public Sub UserLogListsLoginsWithWorkspaceAndTime()
        ' A workspace of its own ensures that the UserLog lookup below finds only the admin's
        ' login made in this test.
        Dim ws As String = "Log" & Guid.NewGuid().ToString("N").Substring(0, 8)
        site.Sql("INSERT INTO Workspaces (cName) VALUES ('" & ws & "');")
        Dim email As String = LoginTests.AddUser(site, "log1")
        ' The ampersand checks that the log page HTML-encodes names, as asserted at the end.
        site.Sql("UPDATE Users SET cLastName = 'Smith & Co' WHERE cEmail = '" & email & "';")
        LoginTests.LogIn(site, email, "pw")
        ' Only this admin login goes into the new workspace, because the user above logs into
        ' workspace 1.
        Dim b As Browser = LoginTests.LogIn(site, "admin", "admin", site.Sql("SELECT RID FROM Workspaces WHERE cName = '" & ws & "';"))
        ' Concatenating the two columns gives yyyyMMddHHmmss; for example '20240105' and '093000'
        ' give "20240105093000", which is 5 Jan 2024 09:30:00.
        Dim stamp As String = site.Sql("SELECT iDate || iTime FROM UserLog WHERE kWorkspace = (SELECT RID FROM Workspaces WHERE cName = '" & ws & "');")
        Dim at As Date = Date.ParseExact(stamp, "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture)
        ' The window allows for the site's clock running slightly behind or ahead of the test's.
        Assert.InRange(at, Now.AddMinutes(-5), Now.AddMinutes(1))
        b.GetPage("userlog.aspx")
        ' Setting __EVENTTARGET imitates the dropdown's automatic postback; user 1 is the account
        ' CommentsTests shows as System Administrator.
        b.Submit("cmbUsers", "1", "__EVENTTARGET", "cmbUsers")
        ' The quoted separators keep "/" and ":" fixed whatever the culture, so the expected cell
        ' reads, for example, 05/01/2024 09:30:00.
        Assert.Matches(at.ToString("dd'/'MM'/'yyyy HH':'mm':'ss", Globalization.CultureInfo.InvariantCulture) & "</td><td>" & ws, b.Html)
        b.Submit("cmbUsers", Rid(email), "__EVENTTARGET", "cmbUsers")
        Assert.Contains(">log1 Smith &amp; Co</td><td>log1@example.org<", b.Html)
    End Sub

    <Fact>
    Public Sub WrongSerialKeyLeavesTheNoticeOn()
        Dim b As Browser = Admin()
        b.GetPage("frmcode.aspx")
        ' An invalid key is still reported as saved and stored as typed.
        Assert.Contains("Saved", b.Submit("txtserial", "NOT-A-KEY", "btnsubmit", "Save"))
        Assert.Equal("NOT-A-KEY", site.Sql("SELECT SerialKey FROM Licence;"))
        ' An anonymous login page still shows the unregistered notice, so the stored key was not
        ' accepted.
        Assert.Contains("lblreg", New Browser(site.BaseUrl).GetPage("login.aspx"))
        ' Removing the key leaves the shared site without a licence row for later tests.
        site.Sql("DELETE FROM Licence;")
    End Sub

    <Fact>
    Public Sub LogoutAdminEndsTheSession()
        Dim b As Browser = Admin()
        b.GetPage("logoutadmin.aspx")
        b.GetPage("userlist.aspx")
        ' After logging out, the admin page redirects to the login page.
        Assert.EndsWith("/login.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub UserCannotOpenAdministratorPages()
        Dim b As Browser = UserLogIn(LoginTests.AddUser(site, "adm5"))
        Assert.EndsWith("/index.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        ' The path names administrator/ because the user's current page is /index.aspx.
        b.GetPage("administrator/authenticated.aspx")
        Assert.EndsWith("/login.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub
End Class
