' Folders and files: the list, create folder, upload, batch upload, details, history, move, search and export pages.
<Collection("site")>
Public Class FilesTests
    Private ReadOnly site As SiteFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own suffix for the names
    ''' it creates.
    ''' </summary>
    Private ReadOnly id As String = Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New(ByVal site As SiteFixture)
        Me.site = site
    End Sub

    ''' <summary>Opens ListFiles.aspx as a new user: the login page, then back to the list.</summary>
    Private Function NewUser(Optional ByVal permissions As String = "1;2;3;4;5;6;7;8") As Browser
        Dim b As New Browser(site.BaseUrl)
        b.GetPage("ListFiles.aspx")
        ' The e-mail starts with the permission string's length, so the default "1;2;3;4;5;6;7;8"
        ' (15 characters) gives 15files<id> and "1" gives 1files<id>.
        b.Submit("usrname", LoginTests.AddUser(site, permissions.Length & "files" & id, 2, permissions), "pass", "pw", "cmbWS", "1", "btnsubmit", "Login")
        Return b
    End Function

    Private Function Upload(ByVal b As Browser, ByVal address As String, ByVal name As String, ByVal content As Object, ByVal ParamArray more() As Object) As String
        ' String content is sent as UTF-8; any other value must already be a byte array.
        Dim bytes As Byte() = If(TypeOf content Is String, Text.Encoding.UTF8.GetBytes(CStr(content)), content)
        b.GetPage(address)
        ' The extra pairs come after the file and button, so one of them can replace either.
        Return b.Submit(New Object() {"uploadfile", New FileContent(name, bytes), "btnUpload", "Upload"}.Concat(more).ToArray())
    End Function

    Private Function Rid(ByVal table As String, ByVal name As String) As String
        ' max(RID) takes the newest row of that name.
        Return site.Sql("SELECT max(RID) FROM " & table & " WHERE cName = '" & name & "';")
    End Function

    Private Function Folder(ByVal name As String, Optional ByVal parent As String = "0") As String
        ' Parent 0 is the root of workspace 1.
        site.Sql("INSERT INTO Folders (cName, kParent, kWorkspace) VALUES ('" & name & "', " & parent & ", 1);")
        Return Rid("Folders", name)
    End Function

    <Fact>
    Public Sub ListShowsFoldersAndFiles()
        Dim parent As String = Folder("lp" & id)
        Dim child As String = Folder("ls" & id, parent)
        ' The &, < and > check that folder names are HTML-encoded in the list.
        Folder("R&D <" & id & ">", parent)
        ' Status 7 is locked, which should show checked_out.png. The INSERT ... SELECT gives every
        ' file in the folder an upload dated 20240105 093000, expected as 05/01/2024 09:30:00.
        site.Sql("INSERT INTO Files (cName, cDesc, kFolder, kStatus, kWorkspace) VALUES ('la" & id & ".txt', 'open', " & parent & ", 8, 1), ('lb" & id & ".txt', 'locked', " & parent & ", 7, 1);" &
                 "INSERT INTO FileHistory (kFiles, iVer, kUsers, kAction, iDate, iTime) SELECT RID, 1, 1, 1, '20240105', '093000' FROM Files WHERE kFolder = " & parent & ";")
        Dim html As String = NewUser().GetPage("ListFiles.aspx?folderid=" & parent)
        Assert.Contains("\lp" & id, html)
        Assert.Contains("ListFiles.aspx?folderid=" & child & """>ls" & id, html)
        Assert.Contains(">R&amp;D &lt;" & id & "&gt;</a>", html)
        ' List checkboxes carry F_ for files and D_ for folders, the values the move tests post as
        ' chkrow.
        Assert.Contains("value=F_" & Rid("Files", "la" & id & ".txt") & ">", html)
        Assert.Contains("FileDetails.aspx?fileid=" & Rid("Files", "lb" & id & ".txt") & """>lb" & id, html)
        Assert.Contains("checked_out.png", html)
        Assert.Contains("05/01/2024 09:30:00", html)
    End Sub

    <Fact>
    Public Sub CreateFolderRefusesSameNameAndFourthLevel()
        Dim b As Browser = NewUser()
        Dim parent As String = "0"
        For Each level As String In {"c1", "c2", "c3"}
            b.GetPage("CreateFolder.aspx?folderid=" & parent)
            b.Submit("txtname", level & id, "txtdesc", "level " & level, "btnCreate", "Create")
            Assert.Contains(">" & level & id & "</a>", b.Html)
            ' Each new level becomes the parent of the next, so the loop leaves parent set to the
            ' third-level folder.
            parent = site.Sql("SELECT RID FROM Folders WHERE cName = '" & level & id & "' AND kParent = " & parent & ";")
        Next
        Assert.Contains("No more folder levels allowed.", b.GetPage("CreateFolder.aspx?folderid=" & parent))
        b.GetPage("CreateFolder.aspx?folderid=0")
        ' c2 sits under c1, not at the root, yet the root refuses the name, and the count shows
        ' nothing was added.
        Assert.Contains("Folder with the same name already exists.", b.Submit("txtname", "c2" & id, "btnCreate", "Create"))
        Assert.Equal("1", site.Sql("SELECT count(*) FROM Folders WHERE cName = 'c2" & id & "';"))
    End Sub

    <Fact>
    Public Sub UploadNewFileAndVersionWithMailRefusingOtherName()
        Dim b As Browser = NewUser()
        Dim name As String = "up" & id & ".txt"
        ' This user belongs only to workspace 11; its list '11;' contains the text "1;", so the
        ' notice must not reach it.
        site.Sql("INSERT INTO Users (cEmail, cPwd, cFirstName, cLastName, cWorkspaces, kStatus, kRoles) VALUES ('ws11" & id & "@example.org', 'pw', 'W', 'Eleven', '11;', 2, 2);")
        Assert.Contains(name, Upload(b, "UploadFile.aspx?folderid=0", name, "first", "txtDesc", "notes", "chknotify", "on"))
        Dim fileId As String = Rid("Files", name)
        Dim notice As String = site.Mail.WaitFor(name)
        Assert.Contains("A file is just uploaded in your workspace.<br>File Name: " & name, notice)
        Assert.DoesNotContain("ws11" & id, notice)
        ' The file is stored without the drafts/ part of the name, as the lookup by plain name
        ' shows.
        Upload(b, "UploadFile.aspx?folderid=0", "drafts/ud" & id & ".txt", "draft")
        b.GetPage("FileDetails.aspx?fileid=" & Rid("Files", "ud" & id & ".txt"))
        ' Posting back lnkfile downloads the file, whose body comes back as the page text.
        Assert.Equal("draft", b.PostBack("lnkfile"))
        Dim version As String = "UploadFile.aspx?folderid=0&fileid=" & fileId & "&ver=1"
        Assert.Contains("File name must be same as original file name.", Upload(b, version, "other" & id & ".txt", "x"))
        Upload(b, version, name, "second")
        ' Two upload rows, versions 1 and 2: the upload with the other name added nothing.
        Assert.Equal("1,2", site.Sql("SELECT group_concat(iVer) FROM FileHistory WHERE kAction = 1 AND kFiles = " & fileId & ";"))
        Assert.NotNull(site.Mail.WaitFor("<b>new version</b> of file is just uploaded in your workspace.<br>File Name: " & name))
    End Sub

    <Fact>
    Public Sub BatchUploadAddsEachFileOfTheZip()
        Dim b As Browser = NewUser()
        Dim target As String = Folder("bf" & id)
        Dim zip As New MemoryStream()
        ' Disposing the archive writes the zip's directory, so the bytes are read only after End
        ' Using; leaveOpen keeps the stream usable for that.
        Using archive As New Compression.ZipArchive(zip, Compression.ZipArchiveMode.Create, True)
            For Each name As String In {"ba" & id & ".txt", "sub/bb" & id & ".txt"}
                Using w As New StreamWriter(archive.CreateEntry(name).Open())
                    w.Write("content of " & Path.GetFileName(name))
                End Using
            Next
        End Using
        b.GetPage("BatchUpload.aspx")
        Assert.Contains("File uploaded successfully.", b.Submit("targetdir", target, "filezip", New FileContent("batch.zip", zip.ToArray()), "btnUpload", "Upload"))
        For Each name As String In {"ba" & id & ".txt", "bb" & id & ".txt"}
            Dim fileId As String = Rid("Files", name)
            ' Even the entry in sub/ lands directly in the target folder, with one upload row.
            Assert.Equal(target & "|1", site.Sql("SELECT kFolder, (SELECT count(*) FROM FileHistory WHERE kFiles = " & fileId & " AND kAction = 1) FROM Files WHERE RID = " & fileId & ";"))
            b.GetPage("FileDetails.aspx?fileid=" & fileId)
            Assert.Equal("content of " & name, b.PostBack("lnkfile"))
        Next
    End Sub

    <Fact>
    Public Sub FileDetailsDownloadsLogsAndLocks()
        Dim b As Browser = NewUser()
        Dim name As String = "fd" & id & ".bin"
        ' 3000 bytes; 3000 / 1024 = 2.9297, shown as "2.93 KB".
        Dim bytes(2999) As Byte
        Call New Random().NextBytes(bytes)
        Upload(b, "UploadFile.aspx?folderid=0", name, bytes, "txtDesc", "Q&A - draft")
        Dim fileId As String = Rid("Files", name)
        Assert.Contains("2.93 KB", b.GetPage("FileDetails.aspx?fileid=" & fileId))
        Assert.Contains(">Q&amp;A - draft<", b.Html)
        b.PostBack("lnkfile")
        Assert.Equal(bytes, b.Bytes)
        ' Action 6 logs the download, with a six-digit time.
        Assert.Equal("6", site.Sql("SELECT length(iTime) FROM FileHistory WHERE kAction = 6 AND kFiles = " & fileId & ";"))
        b.GetPage("FileDetails.aspx?fileid=" & fileId)
        ' The button's label flips between Lock and Unlock, while status moves between 7 and 8.
        Assert.Contains("value=""Unlock""", b.Submit("btnlock", "Lock"))
        Assert.Equal("7", site.Sql("SELECT kStatus FROM Files WHERE RID = " & fileId & ";"))
        Assert.Contains("value=""Lock""", b.Submit("btnlock", "Unlock"))
        Assert.Equal("8", site.Sql("SELECT kStatus FROM Files WHERE RID = " & fileId & ";"))
    End Sub

    <Fact>
    Public Sub FileHistoryLinksEachVersion()
        Dim b As Browser = NewUser()
        Dim name As String = "fh" & id & ".txt"
        Upload(b, "UploadFile.aspx?folderid=0", name, "version one")
        Dim fileId As String = Rid("Files", name)
        Threading.Thread.Sleep(1100) ' a version is stored under its upload time, to the second
        Upload(b, "UploadFile.aspx?folderid=0&fileid=" & fileId & "&ver=1", name, "version two")
        ' The user NewUser made, 15files<id>, gets an & in the name to check encoding on the
        ' history page.
        site.Sql("UPDATE Users SET cLastName = 'Tester & Co' WHERE cEmail = '15files" & id & "@example.org';")
        Dim html As String = b.GetPage("FileHistory.aspx?fileid=" & fileId)
        Assert.Contains("FileDetails.aspx?fileid=" & fileId & "&ver=2"">View Version", html)
        Assert.Contains(">15files" & id & " Tester &amp; Co<", html)
        b.GetPage("FileDetails.aspx?fileid=" & fileId & "&ver=1")
        Assert.Equal("version one", b.PostBack("lnkfile"))
    End Sub

    <Fact>
    Public Sub MoveFileToFolder()
        Dim b As Browser = NewUser()
        Dim name As String = "mv&" & id & ".txt"
        Upload(b, "UploadFile.aspx?folderid=0", name, "moved")
        Dim fileId As String = Rid("Files", name)
        Dim target As String = Folder("mf" & id)
        b.GetPage("ListFiles.aspx")
        ' Clicking move with one ticked file opens a confirmation page that lists its encoded
        ' name.
        Assert.Contains("mv&amp;" & id & ".txt", b.ClickImage("move", "chkrow", "F_" & fileId))
        Assert.Contains("Items Moved Successfully", b.Submit("targetdir", target, "btnMove", "Move"))
        Assert.Equal(target, site.Sql("SELECT kFolder FROM Files WHERE RID = " & fileId & ";"))
        b.GetPage("FileDetails.aspx?fileid=" & fileId)
        Assert.Equal("moved", b.PostBack("lnkfile"))
        ' a folder moved into itself stays where it is, and the page says so
        Upload(b, "UploadFile.aspx?folderid=" & target, "in" & id & ".txt", "inside")
        b.GetPage("ListFiles.aspx")
        b.ClickImage("move", "chkrow", "D_" & target)
        Assert.Contains("Failed to move items", b.Submit("targetdir", target, "btnMove", "Move"))
        ' kParent is still 0, so the folder stayed at the root.
        Assert.Equal("0", site.Sql("SELECT kParent FROM Folders WHERE RID = " & target & ";"))
    End Sub

    <Fact>
    Public Sub SearchFindsByNameOrDescription()
        Dim b As Browser = NewUser()
        Upload(b, "UploadFile.aspx?folderid=0", "se" & id & ".txt", "x", "txtDesc", "quarterly " & id)
        ' The same file is found first by its description, then by its name.
        For Each text As String In {"quarterly " & id, "se" & id}
            b.GetPage("Search.aspx")
            Assert.Contains("Result: 1 Files Found", b.Submit("txtSearch", text, "btnSearch", "Search"))
            Assert.Contains(">se" & id & ".txt</a>", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub DataExportZipsFolderFilesOrSaysNone()
        Dim b As Browser = NewUser()
        Dim full As String = Folder("ex" & id)
        Dim empty As String = Folder("ee" & id)
        Upload(b, "UploadFile.aspx?folderid=" & full, "ex" & id & ".txt", "export me")
        b.GetPage("DataExport.aspx")
        Assert.Contains("No files found under the folder", b.Submit("cmbfolders", empty, "btndownload", "Download zip"))
        b.GetPage("DataExport.aspx")
        b.Submit("cmbfolders", full, "btndownload", "Download zip")
        Using archive As New Compression.ZipArchive(New MemoryStream(b.Bytes))
            ' Single throws unless the zip holds exactly one entry, which is the file's path
            ' inside the folder.
            Dim entry As Compression.ZipArchiveEntry = archive.Entries.Single()
            Assert.EndsWith("/ex" & id & ".txt", entry.FullName)
            Assert.Equal("export me", New StreamReader(entry.Open()).ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub ListButtonsNeedSelectionAndPermission()
        Dim b As Browser = NewUser()
        For Each button As String In {"delete", "move", "comments", "CreatTask", "EmailDoc"}
            b.GetPage("ListFiles.aspx")
            Assert.Contains("Atleast one item must be selected", b.ClickImage(button))
        Next
        b.GetPage("ListFiles.aspx")
        ' ASP.NET joins several ticked boxes of one name with commas, so this single value stands
        ' for a folder and a file ticked together.
        Assert.Contains("Folders and files can not be moved together", b.ClickImage("move", "chkrow", "D_" & Folder("mx" & id) & ",F_1"))
        Dim viewer As Browser = NewUser("1")
        For Each button As String In {"newfr", "uploadfl", "delete", "CreatTask", "EmailDoc"}
            viewer.GetPage("ListFiles.aspx")
            ' A selection is supplied, so the selection check passes and the missing permissions
            ' are what remain to be refused.
            Assert.Contains("Permission Denied", viewer.ClickImage(button, "chkrow", "F_0"))
        Next
    End Sub
End Class
