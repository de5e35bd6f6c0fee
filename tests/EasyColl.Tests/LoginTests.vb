<Collection("site")>
Public Class LoginTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    Public Shared Function LogIn(ByVal site As SiteFixture, ByVal email As String, ByVal password As String, Optional ByVal workspace As String = "1") As Browser
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("login.aspx")
        ' The result is not checked here; callers assert on Url or Html.
        b.Submit("usrname", email, "pass", password, "cmbWS", workspace, "btnsubmit", "Login")
        Return b
    End Function

    ''' <summary>Adds an authorised user of workspace 1 with every permission and returns its e-mail.</summary>
    Public Shared Function AddUser(ByVal site As SiteFixture, ByVal name As String, Optional ByVal status As Integer = 2, Optional ByVal permissions As String = "1;2;3;4;5;6;7;8") As String
        Dim email As String = name & "@example.org"
        ' Status 2 is authorised; these tests use 1 for pending and 9 for an account that must be
        ' refused.
        site.Sql("INSERT INTO Users (cEmail, cPwd, cFirstName, cLastName, cWorkspaces, kStatus, kRoles, cPermissions) VALUES ('" &
                 email & "', 'pw', '" & name & "', 'Tester', '1;', " & status & ", 2, '" & permissions & "');")
        Return email
    End Function

    <Fact>
    Public Sub AdminLandsInUserListAndUserInIndexThenLogsOut()
        Assert.EndsWith("/administrator/userlist.aspx", LogIn(site, "admin", "admin").Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Dim b As Browser = LogIn(site, AddUser(site, "login1"), "pw")
        Assert.EndsWith("/index.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        ' A successful login writes exactly one UserLog row.
        Assert.Equal("1", site.Sql("SELECT count(*) FROM UserLog WHERE kUser = (SELECT RID FROM Users WHERE cEmail = 'login1@example.org');"))
        b.GetPage("Logout.aspx")
        b.GetPage("index.aspx")
        Assert.EndsWith("/login.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub WrongPasswordPendingBlockedAndOtherWorkspaceAreRefused()
        Dim email As String = AddUser(site, "login2")
        site.Sql("INSERT INTO Workspaces (cName) VALUES ('Other');")
        Dim refused() As Browser = {LogIn(site, email, "wrong"), LogIn(site, AddUser(site, "login3", 1), "pw"),
                                    LogIn(site, AddUser(site, "login4", 9), "pw"), LogIn(site, email, "pw", site.Sql("SELECT max(RID) FROM Workspaces;"))}
        For Each b As Browser In refused
            Assert.Contains("Invalid Credentials!", b.Html)
            Assert.EndsWith("/login.aspx", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Next
        ' The single-character wildcard matches login2 to login4, with login1 excluded, so none of
        ' the refused logins was logged.
        Assert.Equal("0", site.Sql("SELECT count(*) FROM UserLog WHERE kUser IN (SELECT RID FROM Users WHERE cEmail LIKE 'login_@example.org' AND cEmail <> 'login1@example.org');"))
    End Sub

    <Fact>
    Public Sub UnregisteredNoticeAndBuyLinkShow()
        Dim b As New Browser(site.BaseUrl)
        Assert.Contains("lblreg", b.GetPage("login.aspx"))
        ' The buy link posts back and is expected to redirect to contact.htm.
        b.PostBack("lnkbuy")
        Assert.EndsWith("/contact.htm", b.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
    End Sub
End Class
