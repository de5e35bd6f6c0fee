''' <summary>
''' Drives the site's task workflow through browser sessions of a creator and the assignees,
''' checking each step both in the pages and directly in the WorkFlow table via the fixture's
''' sqlite3 access. Every test makes its own users under a prefix of its own, plus its own files and
''' tasks, because all tests of the "site" collection share one running site and database.
''' CreateTask writes a file row and its history with SQL, then creates the task through the
''' CreateWorkPath form, adding the assignees one postback at a time before saving. Pending looks
''' for a link to the task in a user's pending list.
''' </summary>
<Collection("site")>
Public Class TasksTests
    Private ReadOnly site As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Adds a user of workspace 1 and returns its RID.</summary>
    Private Function NewUser(ByVal name As String) As String
        ' AddUser's result is the e-mail to look up; if no row matches, the trimmed sqlite3 output
        ' is the empty string.
        Return site.Sql("SELECT RID FROM Users WHERE cEmail = '" & LoginTests.AddUser(site, name) & "';")
    End Function

    ''' <summary>Creates a task through CreateWorkPath.aspx on a new file and returns its RID.</summary>
    Private Function CreateTask(ByVal owner As Browser, ByVal desc As String, ByVal flow As Boolean, ByVal ParamArray assignees() As String) As String
        ' The description goes into the SQL unescaped, so it must hold no single quote; 'rvwork &
        ' co' becomes the file 'rvwork & co.doc'. All three statements run in one sqlite3 call, so
        ' last_insert_rowid() still refers to the Files insert.
        Dim fileId As String = site.Sql("INSERT INTO Files (cName, cDesc, kFolder, kStatus, kWorkspace) VALUES ('" & desc & ".doc', '', 0, 8, 1);" &
            "INSERT INTO FileHistory (kFiles, iVer, kUsers, kAction, iDate, iTime) VALUES (last_insert_rowid(), 1, 1, 1, '20260101', '090000');" &
            "SELECT max(RID) FROM Files;")
        owner.GetPage("CreateWorkPath.aspx?FileID=" & fileId & "&Ver=0")
        ' Assignees are added in the given order, and the flow test shows that order is kept: the
        ' first one becomes the first next assignee.
        For Each id As String In assignees
            owner.Submit("lstAllUsers", id, "btnAdd", "Add >>")
        Next
        ' Nothing for chkflow leaves the box unticked, making a work task instead of a flow task;
        ' the flow test expects the due date to be 2031 plus today's month and day.
        owner.Submit("txtDesc", desc, "chkflow", If(flow, "on", Nothing), "cmbYear", "2031", "btnSave", "Create Task")
        Assert.Contains("Task Created Successfully", owner.Html)
        ' The task is found again by its description, so descriptions must be unique across the
        ' shared database.
        Return site.Sql("SELECT RID FROM WorkFlow WHERE cDesc = '" & desc & "';")
    End Function

    Private Shared Function Pending(ByVal b As Browser, ByVal task As String) As Boolean
        ' The closing quote keeps task 12 from matching a link to task 123.
        Return b.GetPage("ViewWorkFlow.aspx").Contains("ViewWorkFlowDetails.aspx?RID=" & task & """")
    End Function

    <Fact>
    Public Sub FlowTaskIsMailedForwardedFinishedAndTracked()
        NewUser("wfown") : Dim ann As String = NewUser("wfann"), bob As String = NewUser("wfbob")
        ' This user belongs only to workspace 11 ('11;'), so it must not be offered as an assignee
        ' for a workspace-1 file.
        site.Sql("INSERT INTO Users (cEmail, cPwd, cFirstName, cLastName, cWorkspaces, kStatus, kRoles) VALUES ('wfeleven@example.org', 'pw', 'wfeleven', 'Tester', '11;', 2, 2);")
        Dim owner As Browser = LoginTests.LogIn(site, "wfown@example.org", "pw")
        owner.GetPage("CreateWorkPath.aspx?FileID=1&Ver=0")
        Assert.Contains("wfann Tester", owner.Html)
        Assert.DoesNotContain("wfeleven", owner.Html)
        Dim task As String = CreateTask(owner, "wfreview", True, ann, bob)
        ' Expected: status 4, ann as next assignee, users in the order added, due date 2031 plus
        ' today's MMdd, priority Medium and type wf.
        Assert.Equal("4|" & ann & "|" & ann & "," & bob & "|2031" & Now.ToString("MMdd") & "|Medium|wf",
                     site.Sql("SELECT kStatus, kNextAssignee, cUsers, iDueDate, cPriority, cType FROM WorkFlow WHERE RID = " & task & ";"))
        ' One mail names both assignees.
        Dim mail As String = site.Mail.WaitFor("wfann@example.org")
        Assert.NotNull(mail)
        Assert.Contains("wfbob@example.org", mail)
        Assert.Contains("A new task is created in your workspace", mail)

        Dim a As Browser = LoginTests.LogIn(site, "wfann@example.org", "pw"), b As Browser = LoginTests.LogIn(site, "wfbob@example.org", "pw")
        Assert.True(Pending(a, task))
        Assert.Contains("wfown Tester", a.Html)
        Assert.False(Pending(b, task))
        ' cUsers here is ann's RID followed by 9 (RID 7 gives '79'), so the pending list must
        ' match whole user IDs, not prefixes.
        site.Sql("INSERT INTO WorkFlow (kFile, iVer, cDesc, kStatus, cUsers, kNextAssignee, iDueDate, cPriority, cType) VALUES (1, 1, 'wfother', 4, '" & ann & "9', 0, '20310101', 'Low', 'wt');")
        Assert.DoesNotContain("wfother", a.GetPage("ViewWorkFlow.aspx"))
        ' bob is not the assignee yet: his Forward changes nothing
        b.GetPage("ViewWorkFlowDetails.aspx?RID=" & task)
        Assert.DoesNotContain("Task Forwarded", b.Submit("txtcomm", "not mine", "btnApprove", "Forward"))
        Assert.Equal(ann, site.Sql("SELECT kNextAssignee FROM WorkFlow WHERE RID = " & task & ";"))
        a.GetPage("ViewWorkFlowDetails.aspx?RID=" & task)
        Assert.Contains("wfreview.doc", a.Html)
        a.Submit("txtcomm", "looks fine", "btnApprove", "Forward")
        Assert.Contains("Task Forwarded", a.Html)
        Assert.False(Pending(a, task))
        Assert.True(Pending(b, task))
        b.GetPage("ViewWorkFlowDetails.aspx?RID=" & task)
        ' bob is the last assignee, so his details page shows -none- as the next one.
        Assert.Contains("-none-", b.Html)
        b.Submit("txtcomm", "all done", "btnApprove", "Forward")
        Assert.False(Pending(b, task))
        ' After the last forward the task is complete: status 5 and next assignee 0.
        Assert.Equal("5|0", site.Sql("SELECT kStatus, kNextAssignee FROM WorkFlow WHERE RID = " & task & ";"))

        Dim history As String = owner.GetPage("WFHistory.aspx?rid=" & task)
        ' Newlines are removed because . does not match them.
        Assert.Matches("wfown Tester.*Created.*wfann Tester.*Forwarded.*looks fine.*wfbob Tester.*Forwarded.*all done", history.Replace(vbLf, ""))
        Dim times As MatchCollection = Regex.Matches(history, "\d\d/\d\d/\d{4} \d\d:\d\d:\d\d")
        Assert.Equal(3, times.Count)
        For Each t As Match In times
            ' Created and both Forwarded entries each carry a dd/MM/yyyy HH:mm:ss time within five
            ' minutes of now.
            Assert.InRange(Math.Abs((Date.ParseExact(t.Value, "dd/MM/yyyy HH:mm:ss", Nothing) - Now).TotalMinutes), 0, 5)
        Next
        Assert.Matches("RID=" & task & """>wfreview</a>.*Completed", owner.GetPage("TaskTracking.aspx").Replace(vbLf, ""))
        Assert.Matches("Completed</td><td><a href=""ViewWorkFlowDetails.aspx\?RID=" & task & """", owner.GetPage("TasksStatus.aspx"))
    End Sub

    <Fact>
    Public Sub RevertSendsFlowTaskBackAndWorkTaskHasNoRevert()
        NewUser("rvown") : Dim ann As String = NewUser("rvann"), bob As String = NewUser("rvbob"), cy As String = NewUser("rvcy")
        Dim owner As Browser = LoginTests.LogIn(site, "rvown@example.org", "pw")
        Dim task As String = CreateTask(owner, "rvflow", True, ann, bob, cy)
        Dim a As Browser = LoginTests.LogIn(site, "rvann@example.org", "pw"), b As Browser = LoginTests.LogIn(site, "rvbob@example.org", "pw")
        a.GetPage("ViewWorkFlowDetails.aspx?RID=" & task)
        a.Submit("btnApprove", "Forward")
        b.GetPage("ViewWorkFlowDetails.aspx?RID=" & task)
        ' After ann forwards, bob's form preselects cy, the assignee after him.
        Assert.Contains("selected=""selected"" value=""" & cy & """", b.Html)
        ' Revert sends the task back to the chosen user, ann; the ampersand in the comment checks
        ' that the history HTML-encodes it.
        b.Submit("cmbNext", ann, "txtcomm", "redo page 2 & 3", "btnrevert", "Revert")
        Assert.Contains("Task Reverted", b.Html)
        Assert.True(Pending(a, task))
        Assert.False(Pending(b, task))
        ' ann's entry then has no last name, yet bob's Reverted entry must still appear.
        site.Sql("UPDATE Users SET cLastName = NULL WHERE RID = " & ann & ";")
        Assert.Matches("rvbob Tester.*Reverted.*redo page 2 &amp; 3", owner.GetPage("WFHistory.aspx?rid=" & task).Replace(vbLf, ""))
        site.Sql("UPDATE Users SET cLastName = 'Tester' WHERE RID = " & ann & ";")

        Dim work As String = CreateTask(owner, "rvwork & co", False, ann, bob)
        ' A work task goes to all assignees at once: bob has it pending before ann acts.
        Assert.True(Pending(b, work))
        Assert.Contains(">rvwork &amp; co</a>", b.Html)
        Assert.Matches("<input[^>]*disabled[^>]*id=""btnrevert""", b.GetPage("ViewWorkFlowDetails.aspx?RID=" & work))
    End Sub

    <Fact>
    Public Sub CreatorCancelsAndArchivesTasks()
        NewUser("tkown") : Dim ann As String = NewUser("tkann")
        Dim owner As Browser = LoginTests.LogIn(site, "tkown@example.org", "pw")
        owner.GetPage("CreateWorkPath.aspx?FileID=1&Ver=0")
        ' Saving with no assignee is refused with the page's message.
        Assert.Contains("Atleast one item must be selected", owner.Submit("txtDesc", "tknobody", "btnSave", "Create Task"))
        Dim cancel As String = CreateTask(owner, "tkcancel", True, ann), archive As String = CreateTask(owner, "tkarchive", True, ann)
        Dim cancel2 As String = CreateTask(owner, "tkcancel2", True, ann)
        owner.GetPage("TaskTracking.aspx")
        ' Two tasks are cancelled in one submit via a comma-separated chkrow value.
        owner.Submit("chkrow", cancel & "," & cancel2, "btnCancelled", "Cancel Task")
        ' Cancelled tasks drop out of the tracking list but stay in TasksStatus; an archived task
        ' stays in both.
        Assert.DoesNotContain("RID=" & cancel & """", owner.Html)
        Assert.DoesNotContain("RID=" & cancel2 & """", owner.Html)
        owner.Submit("chkrow", archive, "btnArch", "Archive")
        Assert.Matches("RID=" & archive & """>tkarchive</a>.*Archived", owner.Html.Replace(vbLf, ""))
        Dim status As String = owner.GetPage("TasksStatus.aspx")
        Assert.Contains("Cancelled</td><td><a href=""ViewWorkFlowDetails.aspx?RID=" & cancel & """", status)
        Assert.Contains("Archived</td><td><a href=""ViewWorkFlowDetails.aspx?RID=" & archive & """", status)
        Assert.Matches("Created.*Cancelled", owner.GetPage("WFHistory.aspx?rid=" & cancel).Replace(vbLf, ""))
        Dim a As Browser = LoginTests.LogIn(site, "tkann@example.org", "pw")
        Assert.False(Pending(a, cancel))
        Assert.False(Pending(a, archive))
    End Sub
End Class
