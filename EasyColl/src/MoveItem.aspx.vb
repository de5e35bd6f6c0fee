Imports System.Web.UI.WebControls
Imports System.Web.UI

''' <summary>
''' Page for moving the selected folders or files into another folder. The page lists the selected
''' items, offers a drop-down of target folders, and on the button click moves both the directories
''' on disk and the parent keys in the database.
''' </summary>
Public Class MoveItem
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.

    Protected WithEvents tblsel As System.Web.UI.WebControls.Table
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents btnMove As System.Web.UI.WebControls.Button
    Protected WithEvents frmMoveItem As System.Web.UI.HtmlControls.HtmlForm
    ''' <summary>
    ''' Comma-separated record ids. Page fields do not survive between requests, so Page_Load
    ''' re-reads this from the query string on every request, including the postback that runs
    ''' btnMove_Click.
    ''' </summary>
    Dim strSelectedIDs As String
    ''' <summary>
    ''' "D" means the ids are folders and "F" means they are files. Any other value makes
    ''' fillSelected and btnMove_Click do nothing.
    ''' </summary>
    Dim chrType As Char

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents targetdir As System.Web.UI.WebControls.DropDownList

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        strSelectedIDs = Request.QueryString("RIDs")
        ' Assigning the query string value to a Char keeps only its first character, so "DIR"
        ' would still select folder mode.
        chrType = Request.QueryString("TYPE")

        'Only a comma separated list of numeric ids may go into the queries
        If Not strSelectedIDs Is Nothing AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(strSelectedIDs, "^[0-9, ]*$") Then
            ' Only digits, commas and spaces pass the check. For example, "3, 7,12" is kept, but
            ' "3;7" becomes empty. On the first load an empty list shows the message below and
            ' disables the move button.
            strSelectedIDs = ""
        End If

        ' On postback the lists are not refilled. The click handler reads the target the user
        ' picked in targetdir.
        If Not Page.IsPostBack Then

            'At least one select item must be there
            'Else throw an error
            If strSelectedIDs Is Nothing Or strSelectedIDs = "" Then
                lblmsg.Text = "Atleast one item must be selected"
                btnMove.Enabled = False

            Else
                'fill the table with selected items
                fillSelected()

                'fill all the table
                fillAllFolders()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after Page_Load for the same request, so strSelectedIDs and chrType are already loaded
    ''' and filtered.
    ''' </summary>
    Private Sub btnMove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMove.Click

        ' The success text is set before the move. MoveFile and MoveFolder overwrite it with the
        ' failure text from their Catch blocks.
        lblmsg.Text = "Items Moved Successfully"

        If chrType = "D" Then
            MoveFolder(strSelectedIDs)
        ElseIf chrType = "F" Then
            ' pfolder is the folder the files are in now. MoveFile uses it to build the source
            ' path of each stored file directory.
            MoveFile(strSelectedIDs, CType(Request.QueryString("pfolder"), Integer))
        End If
    End Sub

    ''' <summary>
    ''' Adds one table row per selected record, showing an icon and the name. The folder icon is
    ''' fixed, and file icons come from General.GetFileIcon based on the file name.
    ''' </summary>
    Private Sub fillSelected()

        Dim tdr As OleDb.OleDbDataReader
        Dim da As New DataAccess()
        If chrType = "D" Then
            Try
                ' The filtered id list goes straight into the IN clause. For example, "3,7" gives
                ' "where rid in (3,7)".
                tdr = da.GetDataReader("select rid,cname from Folders where rid in (" & strSelectedIDs & ")")

                While tdr.Read()

                    Dim r As New TableRow()
                    Dim c1 As New TableCell()
                    ' The cell text is rendered as raw markup, so only the name is HTML-encoded
                    ' and the img tag stays markup.
                    c1.Text = "<img src=""images\folder.gif"">&nbsp;" & Server.HtmlEncode(tdr("cname"))
                    r.Cells.Add(c1)

                    tblsel.Rows.Add(r)

                End While
            Catch exp As Exception
                ' Errors are logged only. Rows added before the failure stay in the table.
                General.LogError(exp)
            Finally
                tdr.Close()
                da = Nothing
            End Try

        ElseIf chrType = "F" Then

            Try
                tdr = da.GetDataReader("select rid,cname from Files where rid in (" & strSelectedIDs & ")")

                While tdr.Read()

                    Dim r As New TableRow()
                    Dim c1 As New TableCell()
                    c1.Text = "<img src=""" & General.GetFileIcon(tdr("cname")) & """>&nbsp;" & Server.HtmlEncode(tdr("cname"))
                    r.Cells.Add(c1)

                    tblsel.Rows.Add(r)

                End While
            Catch exp As Exception
                General.LogError(exp)
            Finally
                tdr.Close()
                da = Nothing
            End Try
        End If

    End Sub

    ''' <summary>
    ''' For each file id, this reads its history rows with kaction = 1. Each row names a directory
    ''' "&lt;id&gt;_&lt;idate&gt;&lt;itime&gt;" under the source folder. For id 12 with idate A and
    ''' itime B, that is "12_AB". Each existing directory is moved under the target folder. After
    ''' the loop, one update repoints all selected files.
    ''' </summary>
    Private Sub MoveFile(ByVal strIDs As String, ByVal intFolderID As Integer)
        Dim CurrentDir, DestDir As System.IO.DirectoryInfo
        Dim Sql As String
        Dim IDs As System.Array
        Dim intCount As Integer
        Dim da As New DataAccess()
        Dim tdr As OleDb.OleDbDataReader

        ' Splitting gives one array entry per id, so UBound is the count minus one.
        IDs = strIDs.Split(","c)

        Try
            For intCount = 0 To UBound(IDs)

                'Get the history of move file
                tdr = da.GetDataReader("SELECT idate,itime from filehistory where kfiles = " & IDs(intCount) & " and kaction =1")
                ' Each matching history row stands for one stored directory of this file on disk.
                ' Rows whose directory is missing are skipped.
                While tdr.Read()

                    'the move file record is in the filehistory
                    CurrentDir = New IO.DirectoryInfo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(intFolderID) & "\" & IDs(intCount) & "_" & tdr("idate") & tdr("itime")))

                    'If moved file exist's move it to the parent folder
                    If (CurrentDir.Exists) Then

                        'We have to go up so go till root from where we need the location of dir
                        Dim dirPath As String

                        dirPath = General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(targetdir.SelectedValue)


                        'Check for dir existance if does not exist then create it
                        DestDir = New IO.DirectoryInfo(DiskPath(dirPath))

                        ' DirectoryInfo.MoveTo needs the destination's parent to exist, so the
                        ' target folder directory is created first when it is missing.
                        If DestDir.Exists Then

                            CurrentDir.MoveTo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(targetdir.SelectedValue) & "\" & IDs(intCount) & "_" & tdr("idate") & tdr("itime")))

                        Else

                            'Create Dir
                            DestDir.Create()
                            CurrentDir.MoveTo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(targetdir.SelectedValue) & "\" & IDs(intCount) & "_" & tdr("idate") & tdr("itime")))

                        End If
                    End If

                End While
                ' The reader is closed before the next id opens a new one.
                tdr.Close()
            Next

            ' This runs only after every disk move has finished. An exception in the loop skips
            ' the update and shows the failure text.
            Sql = "Update Files set kFolder = " & targetdir.SelectedValue & " where rid in (" & strSelectedIDs & ")"
            da.ExecuteQuery(Sql)
        Catch exp As Exception
            General.LogError(exp)
            lblmsg.Text = "Failed to move items"
        Finally
            da = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Each selected folder's directory is found from its own location. It is moved under the
    ''' target folder's location and keeps the name returned by GetFolderName. A source directory
    ''' that is not on disk is skipped, and the database update still runs.
    ''' </summary>
    Private Sub MoveFolder(ByVal strIDs As String)
        Dim CurrentDir, DestDir As System.IO.DirectoryInfo
        Dim Sql As String
        Dim IDs As System.Array
        Dim intCount As Integer
        Dim da As New DataAccess()

        IDs = strIDs.Split(","c)

        Try
            'Move folder(s) by creating their current folder
            'from root of workspace
            For intCount = 0 To UBound(IDs)

                'Get current directory
                CurrentDir = New IO.DirectoryInfo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(IDs(intCount))))

                If CurrentDir.Exists Then

                    'Move physical dir at the location where we move dir
                    DestDir = New IO.DirectoryInfo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(targetdir.SelectedValue)))

                    If DestDir.Exists Then
                        CurrentDir.MoveTo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(targetdir.SelectedValue) & "\" & General.GetFolderName(IDs(intCount))))
                    Else

                        'Create Dir
                        DestDir.Create()

                        CurrentDir.MoveTo(DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & General.GetFileLocation(targetdir.SelectedValue) & "\" & General.GetFolderName(IDs(intCount))))

                    End If
                End If
            Next

            ' Setting kParent to the selected value re-parents every selected folder. A value of 0
            ' makes them top-level.
            Sql = "Update Folders set kParent = " & targetdir.SelectedValue & " where rid in (" & strSelectedIDs & ")"
            da.ExecuteQuery(Sql)

        Catch exp As Exception
            General.LogError(exp)
            lblmsg.Text = "Failed to move items"
        Finally
            da = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills targetdir with the root and with folders up to three levels deep. Each item's text is
    ''' the path joined with backslashes, such as "Docs\Specs\Drafts", and its value is the folder's
    ''' rid. Folders deeper than three levels are not offered.
    ''' </summary>
    Private Sub fillAllFolders()

        Dim tdr, tdr1, tdr2 As OleDb.OleDbDataReader
        Dim da As New DataAccess
        Dim Sql As String

        Try
            ' Top-level folders have kparent = 0 and are limited to the current workspace. The
            ' deeper queries select by parent id only.
            Sql = "select rid,cname from Folders where kparent=0 and kWorkspace = " & Session("WSID")
            tdr = da.GetDataReader(Sql)

            ' The root item's value is 0, which matches kparent = 0. Choosing it stores 0 as the
            ' new parent or folder key.
            targetdir.Items.Add(New ListItem("\(root)", 0))
            While tdr.Read()

                targetdir.Items.Add(New ListItem(tdr("cname"), tdr("rid")))
                Sql = "select rid,cname from Folders where kparent=" & tdr("rid")
                tdr1 = da.GetDataReader(Sql)

                While tdr1.Read()

                    targetdir.Items.Add(New ListItem(tdr("cname") & "\" & tdr1("cname"), tdr1("rid")))
                    Sql = "select rid,cname from Folders where kparent=" & tdr1("rid")
                    tdr2 = da.GetDataReader(Sql)

                    While tdr2.Read()

                        targetdir.Items.Add(New ListItem(tdr("cname") & "\" & tdr1("cname") & "\" & tdr2("cname"), tdr2("rid")))

                    End While
                    ' Each inner reader is closed before the outer reader advances, so at most
                    ' three readers are open at once.
                    tdr2.Close()
                End While
                tdr1.Close()
            End While
            tdr.Close()
        Catch exp As Exception
            General.LogError(exp)
        Finally
            da = Nothing
        End Try

    End Sub

End Class
