Option Strict Off
Imports EasyColl
Imports System.IO

''' <summary>
''' Code-behind for a page that shows one folder of the session's workspace (WSID) as a table of
''' subfolders and files. It turns the checkbox selection into delete, move, upload, comment, task
''' and email actions. Most actions check the session's cPerm first and then redirect to another
''' page.
''' </summary>
Public Class ListFiles
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rows are added in code on each request. Dynamically added table rows are not kept in view
    ''' state, so every handler that stays on this page calls ListFiles again.
    ''' </summary>
    Protected WithEvents tblfiles As System.Web.UI.WebControls.Table
    Protected WithEvents newfr As System.Web.UI.WebControls.ImageButton
    Protected WithEvents uploadfl As System.Web.UI.WebControls.ImageButton
    Protected WithEvents move As System.Web.UI.WebControls.ImageButton
    Protected WithEvents delete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents search As System.Web.UI.WebControls.ImageButton
    Protected WithEvents comments As System.Web.UI.WebControls.ImageButton
    Protected WithEvents CreatTask As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents EmailDoc As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblpath As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Set only on the first GET. Postback handlers read the folder from ViewState("FolderID")
    ''' instead.
    ''' </summary>
    Dim m_intFolderID As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not IsPostBack Then

            ' With Option Strict Off the query string converts to Integer: a missing folderid
            ' gives 0 and a non-numeric one throws.
            m_intFolderID = Request.QueryString("folderid")

            ' Comparing an Integer with Nothing compares it with 0, so folder 0 is shown as the
            ' root.
            If m_intFolderID <> Nothing Then
                lblpath.Text = "<img src=""images/folder.gif"">&nbsp;\" & Server.HtmlEncode(GetFileLocation(m_intFolderID))
            Else
                lblpath.Text = "\(root)"
            End If

            ' Stored so later postbacks can relist this folder and pass it on in redirects.
            Me.ViewState.Add("FolderID", m_intFolderID)

            Call ListFiles(m_intFolderID)

        End If

        ' Added on every request, not only the first, because the attribute must be present
        ' whenever the page renders. The button posts back only when the page script
        ' deleteaction() returns true.
        delete.Attributes.Add("OnClick", "return deleteaction();")
    End Sub

    Private Sub ListFiles(ByVal intFolderID As Integer)

        Dim dr As OleDb.OleDbDataReader
        Dim da As DataAccess

        ' Unions subfolders (Type 'D', matched on kParent) and files (Type 'F', matched on
        ' kFolder) of this folder in the session's workspace. For each item, the history row with
        ' the highest rid supplies iDate, iTime and the user's full name. Both halves keep the
        ' same columns in the same order, as the UNION needs.
        Dim cSql As String = "SELECT 'D' as Type , Folders.RID,Folders.kstatus, Folders.cName, Folders.cDesc," & _
                                        "(select top 1 FolderHistory.iDate from FolderHistory where kFolders =" & _
                                        " Folders.rid order by FolderHistory.rid desc) as iDate,(select top 1" & _
                                         " FolderHistory.iTime from FolderHistory where kFolders =" & _
                                        "Folders.rid order by FolderHistory.rid desc) as iTime,(select" & _
                                        " Users.cFirstname + ' ' +Users.cLastname " & _
                                        " from Users where Users.rid = (select top 1 FolderHistory.kUsers " & _
                                        " from FolderHistory where FolderHistory.kFolders =" & _
                                        "Folders.rid order by FolderHistory.rid desc)) as cUserName FROM Folders" & _
                                        " where Folders.kWorkspace = " & Session("WSID") & " and kParent = " & intFolderID & _
                                        " UNION " & _
                                        " SELECT 'F' as Type,Files.RID, Files.kstatus, Files.cName, Files.cDesc," & _
                                        " (select top 1 FileHistory.iDate from FileHistory where kfiles =" & _
                                        "Files.rid order by FileHistory.rid desc) as iDate,(select top 1" & _
                                           " FileHistory.iTime from FileHistory where kfiles =" & _
                                        "Files.rid order by FileHistory.rid desc) as iTime,(select" & _
                                        " Users.cFirstname + ' ' +Users.cLastname " & _
                                        " from Users where Users.rid = (select top 1 FileHistory.kUsers " & _
                                        " from FileHistory where FileHistory.kfiles =" & _
                                        "Files.rid order by FileHistory.rid desc)) as cUserName" & _
                                        " from Files where Files.kWorkspace = " & Session("WSID") & " and kFolder = " & intFolderID

        da = New DataAccess

        Try

            dr = da.GetDataReader(cSql)

            Dim row As TableRow
            Dim remainder As Integer
            ' Row counter for striping. x starts at 1, so the 2nd, 4th and later even rows get
            ' gridbg; x = 4 gives remainder 0.
            Dim x As Integer = 1

            Dim chkbox As TableCell
            Dim fcell As TableCell
            Dim cdesc As TableCell
            Dim idate As TableCell
            Dim cuser As TableCell
            Dim ihist As TableCell

            While dr.Read

                row = New TableRow
                row.HorizontalAlign = HorizontalAlign.Center
                row.VerticalAlign = VerticalAlign.Middle

                Math.DivRem(x, 2, remainder)

                If (remainder = 0) Then
                    row.CssClass = "gridbg"
                End If

                x = x + 1

                chkbox = New TableCell
                fcell = New TableCell
                fcell.VerticalAlign = VerticalAlign.Bottom
                cdesc = New TableCell
                idate = New TableCell
                cuser = New TableCell
                ihist = New TableCell

                ' Rows with kstatus 7 show the checked_out image instead of a checkbox, so they
                ' can never be selected for any action below.
                If dr.Item("kstatus") = 7 Then
                    chkbox.Text = "<img src=""images\checked_out.png"">"
                Else
                    ' Every checkbox is named chkrow with value '<Type>_<rid>', such as 'F_42'.
                    ' ASP.NET joins the checked values with commas, as in 'D_3,F_42', which is the
                    ' format every handler splits.
                    chkbox.Text = "<input type=""checkbox"" name=""chkrow"" class=""chkbox"" value=" & _
                                     dr.Item("type") & "_" & dr.Item("rid") & ">"
                End If

                If dr.Item("type") = "D" Then
                    fcell.Text = "<img src=""images/folder.gif"">&nbsp;<font color=""#ff6633""> <a href=""ListFiles.aspx?folderid=" & dr.Item("rid") & """>" & _
                        Server.HtmlEncode(dr.Item("cname")) & "</a></font>"
                Else
                    ' Folders link back to this page with their id. Files link to their details
                    ' and get a comment icon, which costs one more query per file row.
                    fcell.Text = "<img src=""" & GetFileIcon(dr.Item("cname")) & """>&nbsp;<a href=""FileDetails.aspx?fileid=" & dr.Item("rid") & """>" & Server.HtmlEncode(dr.Item("cname")) & _
                        "</a>&nbsp;" & GetCommentIcon(dr.Item("rid"))
                End If

                fcell.HorizontalAlign = HorizontalAlign.Left
                ' Database text is HTML-encoded before it goes into the cells.
                cdesc.Text = Server.HtmlEncode(LimitChars(CFN(dr.Item("cDesc"), ""), 7))
                idate.Text = GetDateTime(CFN(dr.Item("idate"), ""), CFN(dr.Item("itime"), ""))
                cuser.Text = Server.HtmlEncode(CFN(dr.Item("cUserName"), ""))

                If dr.Item("type") = "D" Then
                    ihist.Text = ""
                Else
                    ihist.Text = "<a href=""FileHistory.aspx?fileid=" & dr.Item("rid") & """>Show</a>"
                End If

                row.Cells.Add(chkbox)
                row.Cells.Add(fcell)
                row.Cells.Add(cdesc)
                row.Cells.Add(idate)
                row.Cells.Add(cuser)
                row.Cells.Add(ihist)

                tblfiles.Rows.Add(row)

            End While

        Catch ex As Exception

            LogError(ex)

        Finally
            ' dr is Nothing when GetDataReader threw. Errors are only logged, so the table may
            ' come out partly or wholly empty.
            If Not dr Is Nothing Then dr.Close()
            da = Nothing

        End Try

    End Sub

    Private Sub newfr_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles newfr.Click

        If CheckPermissions(CStr(Session("cPerm")), UserPerm.CreateFolder) = False Then

            lblmsg.Text = "Permission Denied"

        Else

            ' Passes the current folder from view state on to CreateFolder.aspx; Redirect ends
            ' this request.
            Response.Redirect("CreateFolder.aspx?folderid=" & Me.ViewState("FolderID"))

        End If

    End Sub

    ''' <summary>
    ''' Checks that the folder belongs to the session's workspace before touching anything. It then
    ''' removes the folder's directory with all contents, and then its row. There is no Try, so a
    ''' failure propagates to delete_Click.
    ''' </summary>
    Public Sub DeleteFolder(ByVal intFolderID As Integer)

        If CheckPermissions(CStr(Session("cPerm")), UserPerm.DeleteFolder) = False Then

            lblmsg.Text = "Permission Denied"

        Else

            Dim strsqlFolder As String = "Delete from Folders where RID =" & intFolderID & _
                                         " and kWorkspace = " & CInt(Session("WSID"))
            Dim da As DataAccess = New DataAccess()

            If CInt(da.ExecuteScaler("SELECT count(*) FROM Folders where RID = " & intFolderID & _
                                     " and kWorkspace = " & CInt(Session("WSID")))) > 0 Then

                ' Same layout as for files: FilePath \ workspace name \ folder location.
                Dim strFolderLoc As String = FilePath & "\" & GetWorkspaceName(CInt(Session("WSID"))) & _
                                             "\" & GetFileLocation(intFolderID)
                Dim objDIR As DirectoryInfo = New DirectoryInfo(DiskPath(strFolderLoc))

                ' Delete(True) is recursive and throws if the directory is missing. The row then
                ' stays, because the database delete comes after.
                objDIR.Delete(True)
                da.ExecuteQuery(strsqlFolder)

            End If

            da = Nothing

        End If

    End Sub
    Public Sub DeleteFile(ByVal intFileID As Integer)

        Dim dr As OleDb.OleDbDataReader
        Dim strFileLoc As String
        Dim strsqlFile As String
        Dim da As DataAccess
        Dim objDIR As DirectoryInfo

        If CheckPermissions(CStr(Session("cPerm")), UserPerm.DeleteFile) = False Then

            lblmsg.Text = "Permission Denied"

        Else

            da = New DataAccess()

            Try

                ' The WHERE condition on FileHistory.kAction keeps only files that have a kAction
                ' 1 history row, despite the LEFT JOIN. The workspace condition limits deletion to
                ' files of the session's workspace.
                dr = da.GetDataReader("SELECT Files.RID, Files.cName, Files.kFolder," & _
                                     " FileHistory.kAction, FileHistory.iDate, FileHistory.iTime" & _
                                     " FROM Files LEFT JOIN FileHistory ON Files.RID = FileHistory.kFiles where Files.rid = " & _
                                     intFileID & " and Files.kWorkspace = " & CInt(Session("WSID")) & _
                                     " and FileHistory.kAction = 1")

                ' If several rows match, the last one read sets the '<id>_<iDate><iTime>'
                ' directory, the same per-upload directory FileForwardEmail reads from.
                While dr.Read
                    strFileLoc = FilePath & "\" & GetWorkspaceName(CInt(Session("WSID"))) & _
                                        "\" & GetFileLocation(CInt(dr.Item("kfolder"))) & "\" & _
                                         intFileID & "_" & dr.Item("idate") & dr.Item("iTime")
                End While
                dr.Close()

                objDIR = New DirectoryInfo(DiskPath(strFileLoc))
                ' Order is disk, then Files, then FileHistory. Any failure jumps to Catch and
                ' skips the remaining steps; a missing directory, for example, leaves both tables
                ' untouched.
                objDIR.Delete(True)

                strsqlFile = "Delete from Files where RID =" & intFileID & _
                             " and kWorkspace = " & CInt(Session("WSID"))
                da.ExecuteQuery(strsqlFile)

                strsqlFile = "Delete from FileHistory where kFiles = " & intFileID
                da.ExecuteQuery(strsqlFile)

            Catch ex As Exception
                LogError(ex)
                lblmsg.Text = "Failed to delete file"
            Finally
                da = Nothing

            End Try

        End If

    End Sub

    Private Sub delete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles delete.Click

        ' Request.Form gives Nothing when no box was checked. Or evaluates both sides, and Nothing
        ' = "" is True in VB, so both cases give the message.
        If Request.Form("chkrow") Is Nothing Or Request.Form("chkrow") = "" Then
            lblmsg.Text = "Atleast one item must be selected"
            Call ListFiles(CInt(Me.ViewState("FolderID")))

        Else

            Dim strval As Array
            Dim str As String
            Dim i As Integer
            Dim id As Array
            Dim delid As Array

            ' A comma means several items were checked. Position 0 cannot hold a comma, since each
            ' value starts with D or F.
            If Request.Form("chkrow").IndexOf(",") > 0 Then

                strval = Request.Form("chkrow").Split(",")

                For i = 0 To UBound(strval)
                    str = strval(i)
                    ' 'F_42' splits into 'F' and '42', and the string id converts to Integer
                    ' implicitly when passed. Items go one by one: an exception from DeleteFolder
                    ' ends the loop, while DeleteFile only sets a message.
                    id = str.Split("_")
                    If id(0) = "D" Then
                        DeleteFolder(id(1))
                    ElseIf id(0) = "F" Then
                        DeleteFile(id(1))
                    End If
                Next

                ' Relists the folder so the table shows the result of the deletes.
                Call ListFiles(CInt(Me.ViewState("FolderID")))

            Else

                delid = Request.Form("chkrow").Split("_")

                If delid(0) = "D" Then
                    DeleteFolder(delid(1))
                ElseIf delid(0) = "F" Then
                    DeleteFile(delid(1))
                End If

                Call ListFiles(CInt(Me.ViewState("FolderID")))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only the first checked item is used. Splitting on both '_' and ',' turns 'D_3,F_42' into D,
    ''' 3, F, 42. A checked folder gets the upload itself; a checked file is passed with the current
    ''' folder and its fileid; with nothing checked, the upload goes to the current folder.
    ''' </summary>
    Private Sub uploadfl_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles uploadfl.Click

        Dim id As Array
        If CheckPermissions(CStr(Session("cPerm")), UserPerm.UploadFile) = False Then

            lblmsg.Text = "Permission Denied"

        Else

            If Not IsNothing(Request.Form("chkrow")) Then

                id = Request.Form("chkrow").Split("_"c, ","c)

                If (id(0) = "D") Then
                    Response.Redirect("UploadFile.aspx?folderid=" & id(1))
                ElseIf (id(0) = "F") Then
                    Response.Redirect("UploadFile.aspx?folderid=" & Me.ViewState("FolderID") & "&fileid=" & id(1))
                End If

            Else

                Response.Redirect("UploadFile.aspx?folderid=" & Me.ViewState("FolderID"))

            End If

        End If

    End Sub
    ''' <summary>
    ''' Collects the ids of the checked items into a comma list for MoveItem.aspx; all checked items
    ''' must be of one type.
    ''' </summary>
    Private Sub move_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles move.Click

        Dim strval As Array
        Dim str As String
        Dim strPassval As String
        Dim i As Integer
        Dim id As Array
        Dim delid As Array
        Dim strType As Char

        If Request.Form("chkrow") Is Nothing Or Request.Form("chkrow") = "" Then
            lblmsg.Text = "Atleast one item must be selected"
            Call ListFiles(CInt(Me.ViewState("FolderID")))

        Else

            If Request.Form("chkrow").IndexOf(",") > 0 Then

                strval = Request.Form("chkrow").Split(",")

                For i = 0 To UBound(strval)
                    str = strval(i)
                    id = str.Split("_")
                    ' strType is a Char whose default equals Nothing, so the check is skipped for
                    ' the first item. For 'D_3,F_4' the second item differs from 'D' and stops the
                    ' move.
                    If strType <> Nothing And strType <> id(0) Then
                        lblmsg.Text = "Folders and files can not be moved together"
                        Call ListFiles(CInt(Me.ViewState("FolderID")))
                        Exit Sub
                    End If
                    If id(0) = "D" Then
                        strType = "D"
                        strPassval += id(1) & ","
                    ElseIf id(0) = "F" Then
                        strType = "F"
                        strPassval += id(1) & ","
                    End If
                Next

                Call ListFiles(CInt(Me.ViewState("FolderID")))

            Else

                delid = Request.Form("chkrow").Split("_")

                If delid(0) = "D" Then
                    strType = "D"
                    strPassval += delid(1) & ","
                ElseIf delid(0) = "F" Then
                    strType = "F"
                    strPassval += delid(1) & ","
                End If

            End If

            ' Drops the trailing comma, so '3,4,' becomes '3,4'.
            strPassval = strPassval.Remove((Len(strPassval) - 1), 1)

            Response.Redirect("MoveItem.aspx?RIDs=" & strPassval & "&TYPE=" & strType & "&pfolder=" & Me.ViewState("FolderID"))
       
        End If

    End Sub

    ''' <summary>
    ''' Only the first checked item counts. If it is a folder there is no redirect and no message,
    ''' and the table is not rebuilt.
    ''' </summary>
    Private Sub comments_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles comments.Click

        If Request.Form("chkrow") Is Nothing Or Request.Form("chkrow") = "" Then
            lblmsg.Text = "Atleast one item must be selected"
            Call ListFiles(CInt(Me.ViewState("FolderID")))

        Else

            Dim id As Array
            id = Request.Form("chkrow").Split("_"c, ","c)

            If id(0) = "F" Then

                Response.Redirect("ListComments.aspx?FileID=" & id(1) & "&Ver=0")

            End If

        End If

    End Sub


    ''' <summary>
    ''' Permission is checked before the selection. Like comments_Click, it uses only the first
    ''' checked item and acts only on a file.
    ''' </summary>
    Private Sub CreatTask_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CreatTask.Click

        If (CheckPermissions(CStr(Session("cPerm")), UserPerm.CreateWorkflow) = False) Then

            lblmsg.Text = "Permission Denied"

        ElseIf Request.Form("chkrow") Is Nothing Or Request.Form("chkrow") = "" Then
            lblmsg.Text = "Atleast one item must be selected"
            Call ListFiles(CInt(Me.ViewState("FolderID")))

        Else

            Dim id As Array
            id = Request.Form("chkrow").Split("_"c, ","c)

            If id(0) = "F" Then

                Response.Redirect("CreateWorkPath.aspx?FileID=" & id(1) & "&Ver=0")

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns a link to the file's comments when the newest version (highest iVer in FileHistory)
    ''' has at least one comment whose user exists, because of the inner join with Users.
    ''' ExecuteScaler's value is converted to Integer. An error is swallowed and leaves intCount at
    ''' 0.
    ''' </summary>
    Private Function GetCommentIcon(ByVal intFileID As Integer) As String

        Dim da As New DataAccess
        Dim strSql As String = "SELECT Comments.rid FROM Comments INNER JOIN Users ON Comments.kUsers = Users.RID " & _
                                "where kFile = " & intFileID & " and iVer= (select max(iVer) from FileHistory where kfiles= " & _
                                intFileID & ") order by Comments.Rid desc"
        Dim intCount As Integer

        Try

            intCount = da.ExecuteScaler(strSql)

        Catch ex As Exception


        Finally
            da = Nothing

        End Try

        ' When the count is 0 the function ends without Return and gives Nothing. Nothing
        ' concatenates as empty text in ListFiles.
        If intCount = 0 Then

        Else
            Return "<a href=""ListComments.aspx?FileID=" & intFileID & "&Ver=0""><img title=""Click here to view comments on this file"" src=""images\info-icon.jpg"" border=0></a>"
        End If

    End Function


    ''' <summary>
    ''' Same selection rule as CreatTask_Click: permission first, then the first checked item, which
    ''' must be a file.
    ''' </summary>
    Private Sub EmailDoc_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles EmailDoc.Click

        If (CheckPermissions(CStr(Session("cPerm")), UserPerm.EmailFile) = False) Then

            lblmsg.Text = "Permission Denied"

        ElseIf Request.Form("chkrow") Is Nothing Or Request.Form("chkrow") = "" Then
            lblmsg.Text = "Atleast one item must be selected"
            Call ListFiles(CInt(Me.ViewState("FolderID")))

        Else

            Dim id As Array
            id = Request.Form("chkrow").Split("_"c, ","c)

            If id(0) = "F" Then

                Response.Redirect("EmailDoc.aspx?FileID=" & id(1) & "&Ver=0")

            End If

        End If

    End Sub

End Class
