Imports OleDb
Imports ICSharpCode.SharpZipLib.Zip
Public Class BatchUpload
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents frmbatch As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents targetdir As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents btnUpload As System.Web.UI.WebControls.Button
    Protected WithEvents filezip As System.Web.UI.HtmlControls.HtmlInputFile

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        btnUpload.Attributes.Add("OnClick", "startup()")
        ' The folder list is filled only on the first load; the items survive postbacks through
        ' view state, so filling again would add duplicates.
        If Not IsPostBack Then
            fillAllFolders()
        End If
    End Sub

    ''' <summary>
    ''' Reads the posted zip one entry at a time, and each file entry goes through its own
    ''' check-and-store pass. That pass enforces the 50-file limit, rejects a name already used in
    ''' the chosen folder and workspace, inserts the Files row, reads its rid back, writes version 1
    ''' to FileHistory and copies the bytes into a new directory. lblmsg is overwritten for each
    ''' entry, so only the last outcome is shown.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Dim objda As New DataAccess
        Dim objzip As New ZipInputStream(filezip.PostedFile.InputStream)
        Dim objentry As ZipEntry
        Dim objfile As IO.FileStream
        Dim intFileID As Integer
        Dim strFile, strDate, strTime, strPath As String
        Try
            objentry = objzip.GetNextEntry()
            While Not objentry Is Nothing
                ' Only the last path segment is kept, so entries from subfolders inside the zip
                ' all land in the chosen folder, and same-named entries from different zip folders
                ' hit the duplicate check.
                strFile = IO.Path.GetFileName(objentry.Name)
                ' Directory entries fall into this empty branch and are skipped.
                If objentry.IsDirectory Then
                ElseIf vals() = False AndAlso CInt(objda.ExecuteScaler("select count(rid) from Files")) >= 50 Then
                    lblmsg.Text = "<br>Free version of TorteTia supports only 50 file uploads."
                    Exit While
                ElseIf CInt(objda.ExecuteScaler("select count(rid) from Files where cName = ? and kFolder = ? and kWorkspace = ?", strFile, targetdir.SelectedValue, Session("WSID"))) > 0 Then
                    ' A duplicate only sets the message; the loop continues with the next entry.
                    lblmsg.Text = "A file already exist with the same name"
                Else
                    objda.ExecuteScaler("Insert into Files(cName,cDesc,kFolder,kStatus,kWorkspace) values(?,'',?,8,?)", strFile, targetdir.SelectedValue, Session("WSID"))
                    ' The duplicate check above keeps at most one row with this name, folder and
                    ' workspace before the insert, so max(rid) picks the row just added.
                    intFileID = objda.ExecuteScaler("Select max(rid) from Files where cName = ? and kFolder = ? and kWorkspace = ?", strFile, targetdir.SelectedValue, Session("WSID"))
                    ' Date and time are taken once, so the history row and the directory name
                    ' carry the same stamp.
                    strDate = GetNumDate()
                    strTime = GetNumTime()
                    objda.ExecuteScaler("Insert into FileHistory(kFiles,iVer,kUsers,kAction,iDate,iTime) values(?,1,?,?,?,?)", intFileID, Session("UserID"), AppActions.UploadFile, strDate, strTime)
                    ' For file rid 42 the directory name is "42_" followed by the date and time
                    ' digits, under FilePath\workspace\folder location; the rid makes it unique
                    ' per upload.
                    strPath = DiskPath(FilePath & "\" & GetWorkspaceName(Session("WSID")) & "\" & GetFileLocation(targetdir.SelectedValue) & "\" & intFileID & "_" & strDate & strTime)
                    IO.Directory.CreateDirectory(strPath)
                    objfile = IO.File.Create(IO.Path.Combine(strPath, strFile))
                    ' CopyTo on a ZipInputStream reads the decompressed bytes of the current entry
                    ' only, up to that entry's end.
                    objzip.CopyTo(objfile)
                    objfile.Close()
                    lblmsg.Text = "File uploaded successfully."
                End If
                objentry = objzip.GetNextEntry()
            End While
        Catch ex As Exception
            ' Any exception is logged and ends processing of the remaining entries; rows and files
            ' written earlier are kept.
            LogError(ex)
        Finally
            objzip.Close()
            objda = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lists the current workspace's folders down to three levels into targetdir, depth-first: each
    ''' root (kparent=0), then its children, then their children. The text is the backslash-joined
    ''' path and the value is the folder rid, e.g. root "Docs" with child "Specs" gives "Docs" and
    ''' "Docs\Specs".
    ''' </summary>
    Private Sub fillAllFolders()
        Dim objda As New DataAccess
        Dim strSQL As String
        Dim objdr As OleDb.OleDbDataReader
        Dim objdr1 As OleDb.OleDbDataReader
        Dim objdr2 As OleDb.OleDbDataReader
        Try
            strSQL = "select rid,cname from Folders where kparent=0 and kWorkspace = " & Session.Item("WSID")
            objdr = objda.GetDataReader(strSQL)
            While objdr.Read
                targetdir.Items.Add(New ListItem(objdr.Item("cname"), objdr.Item("rid")))
                ' Child lookups filter by parent rid only; the workspace filter applies at the
                ' root level.
                strSQL = "select rid,cname from Folders where kparent=" & objdr.Item("rid")
                objdr1 = objda.GetDataReader(strSQL)
                While objdr1.Read
                    targetdir.Items.Add(New ListItem(objdr.Item("cname") & "\" & objdr1.Item("cname"), objdr1.Item("rid")))
                    strSQL = "select rid,cname from Folders where kparent=" & objdr1.Item("rid")
                    objdr2 = objda.GetDataReader(strSQL)
                    While objdr2.Read
                        targetdir.Items.Add(New ListItem(objdr.Item("cname") & "\" & objdr1.Item("cname") & "\" & objdr2.Item("cname"), objdr2.Item("rid")))
                    End While
                    objdr2.Close()
                End While
                objdr1.Close()
            End While

        Catch ex As Exception
            LogError(ex)
        Finally
            ' Closes whichever readers were opened, also on the error path where the loops did not
            ' reach their own Close calls.
            If Not objdr Is Nothing Then objdr.Close()
            If Not objdr1 Is Nothing Then objdr1.Close()
            If Not objdr2 Is Nothing Then objdr2.Close()
            objda = Nothing
        End Try
    End Sub
End Class
