''' <summary>
''' Shows the details of one file version picked by the query string, and lets the user lock or
''' unlock the file and download it. Page_Load reads fileid and ver into fields on every request,
''' but GetFileDetails runs only on the first load. GetFileDetails fills the labels from a Files
''' query with FileHistory subqueries and stores Ver, FilePath and Filename in ViewState. The
''' download handlers depend on those ViewState values being set before they run. The lock button
''' updates the file status and then reloads the details.
''' </summary>
Public Class FileDetails
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lbldesc As System.Web.UI.WebControls.Label
    Protected WithEvents btnlock As System.Web.UI.WebControls.Button
    Protected WithEvents btndw As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblloc As System.Web.UI.WebControls.Label
    Protected WithEvents lblver As System.Web.UI.WebControls.Label
    Protected WithEvents lbldate As System.Web.UI.WebControls.Label
    Protected WithEvents lblsize As System.Web.UI.WebControls.Label
    Protected WithEvents lnkhist As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblhist As System.Web.UI.WebControls.Label
    Protected WithEvents lblnewver As System.Web.UI.WebControls.Label
    Protected WithEvents lnkfile As System.Web.UI.WebControls.LinkButton
    Protected WithEvents phFileicon As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' These fields are read again from the query string on every request, so the postback handlers
    ''' (lock and download) see the same file and version as the first load.
    ''' </summary>
    Private m_FileID As Integer
    Private m_Ver As Integer
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        m_FileID = Request.QueryString("fileid")
        ' When ver is missing from the query string it stays 0, and GetFileDetails treats 0 as
        ' "latest version". The optional default of 1 on GetFileDetails never applies here because
        ' a value is always passed.
        m_Ver = 0
        If Not IsNothing(Request.QueryString("ver")) Then
            m_Ver = Request.QueryString("ver")
        End If

        ' Postbacks skip the reload and rely on ViewState for the control text and for Ver,
        ' FilePath and Filename.
        If Not IsPostBack Then
            GetFileDetails(m_FileID, m_Ver)
        End If
    End Sub
    Private Sub GetFileDetails(ByVal intFileID As Integer, Optional ByVal intVerID As Integer = 1)
        Dim dadb As New DataAccess
        Dim dr As OleDb.OleDbDataReader
        Dim strSQL As String

        'If intVerID is 0 then show details for the current version if the file. This happens when your browsing files in Fileview page
        If intVerID = 0 Then
            ' Each subquery takes the FileHistory row with kAction 1 and the highest iVer for this
            ' file. That row supplies the version number, date, time and user shown.
            strSQL = "SELECT Files.RID, Files.cName,Files.kStatus, Files.cDesc, Files.kFolder, (select top 1 iver from FileHistory where kfiles = " & intFileID & " and kAction = 1 order by iver desc ) as iVer,(select top 1 iDate  from FileHistory where kfiles = " & intFileID & "  and kAction = 1 order by iver desc ) as iDate,(select top 1 iTime  from FileHistory where kfiles = " & intFileID & "  and kAction = 1 order by iver desc ) as iTime,(select top 1 kUsers  from FileHistory where kfiles = " & intFileID & " and kAction = 1 order by iver desc ) as kUser FROM Files where rid = " & intFileID
        Else
            ' Same as above, but limited to the requested iVer. If no such history row exists,
            ' these columns come back null.
            strSQL = "SELECT Files.RID, Files.cName,Files.kStatus, Files.cDesc, Files.kFolder, (select top 1 iver from FileHistory where kfiles = " & intFileID & " and iVer =" & intVerID & " and kAction = 1 order by iver desc ) as iVer,(select top 1 iDate  from FileHistory where kfiles = " & intFileID & " and iVer =" & intVerID & " and kAction = 1 order by iver desc ) as iDate,(select top 1 iTime  from FileHistory where kfiles = " & intFileID & " and iVer =" & intVerID & " and kAction = 1 order by iver desc ) as iTime,(select top 1 kUsers  from FileHistory where kfiles = " & intFileID & " and iVer =" & intVerID & " and kAction = 1 order by iver desc ) as kUser FROM Files where rid = " & intFileID
        End If
        Try
            dr = dadb.GetDataReader(strSQL)
            ' The body runs once for each row returned. If more than one row comes back, the last
            ' row's values remain in the controls and ViewState.
            While dr.Read
                phFileicon.Text = "<img src=""" & General.GetFileIcon(dr("cname")) & """>"
                lnkfile.Text = Server.HtmlEncode(dr("cname"))
                lblver.Text = dr("iver")
                ' Ver is kept for PromptDownload, which writes it into the history row it inserts.
                ViewState.Add("Ver", dr("iver"))
                lbldate.Text = General.GetDateTime(dr("iDate"), dr("iTime"))
                lbldesc.Text = Server.HtmlEncode(CFN(dr("cdesc")))
                lblloc.Text = "\" & General.GetFileLocation(dr("kfolder"))
                lblhist.Text = "<a href=""FileHistory.aspx?fileid=" & dr("rid") & """>View History</a>"
                ' Only the user recorded on the selected history row keeps the lock button
                ' enabled.
                If Not dr("kuser") = Session("UserID") Then btnlock.Enabled = False
                ' A status of 7 shows "Unlock" and plain text in place of the upload link. Any
                ' other status shows "Lock" and a link that passes the file id, folder and version
                ' to UploadFile.aspx.
                If dr("kstatus") = 7 Then
                    btnlock.Text = "Unlock"
                    lblnewver.Text = "Upload Newer Version"
                Else
                    btnlock.Text = "Lock"
                    lblnewver.Text = "<a href=""UploadFile.aspx?fileid=" & dr("rid") & "&folderid=" & dr("kFolder") & "&ver=" & dr("iVer") & """>Upload Newer Version</a>"
                End If

                ' lblloc.Text already starts with "\" at this point. The last folder is the file
                ' id, an underscore, then iDate and iTime joined together. For example, file 12
                ' with iDate D and iTime T gives "12_DT".
                ViewState.Add("FilePath", DiskPath(General.FilePath & "\" & General.GetWorkspaceName(Session("WSID")) & "\" & lblloc.Text & "\" & intFileID & "_" & dr("idate") & dr("iTime") & "\" & dr("cname")))
                ViewState.Add("Filename", dr("cname"))
            End While
            'to obtain file size
            Dim finfo As IO.FileInfo
            Dim lngSize As Long
            ' If no row was read, FilePath is Nothing and the FileInfo constructor throws. The
            ' Catch below logs the error and lblsize stays empty.
            finfo = New IO.FileInfo(ViewState("FilePath"))
            lngSize = finfo.Length
            ' Bytes are shown in KB to two decimals. For example, 3584 bytes gives 3.5 KB.
            lblsize.Text = Math.Round(lngSize / 1024, 2) & " KB"
        Catch ex As Exception
            LogError(ex)
        Finally
            ' dr is still Nothing if GetDataReader threw.
            If Not dr Is Nothing Then dr.Close()
            dadb = Nothing
        End Try
    End Sub
    Private Sub lnkfile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkfile.Click
        PromptDownload()
    End Sub
    Private Sub PromptDownload()
        Dim dadb As New DataAccess
        Try
            ' The download is recorded as a DownloadFile action for the stored version. If the
            ' insert fails, the error is only logged and the file is still sent.
            dadb.ExecuteQuery("Insert into FileHistory (kFiles,iVer,kUsers,kAction,iDate,iTime) values(" & m_FileID & "," & ViewState("Ver") & "," & Session("UserID") & "," & General.AppActions.DownloadFile & "," & GetNumDate() & ",'" & GetNumTime() & "')")
        Catch ex As Exception
            LogError(ex)
        Finally
            dadb = Nothing
        End Try

        Response.AppendHeader("content-disposition", "attachment; filename=" & ViewState("Filename"))
        Response.WriteFile(ViewState("FilePath"))
        ' Ending the response stops the page from adding its own markup after the file bytes.
        Response.End()
    End Sub

    Private Sub btnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnlock.Click
        Dim dadb As New DataAccess
        ' The choice follows the button text restored from ViewState, so it reflects the status at
        ' the last load.
        If btnlock.Text = "Lock" Then
            dadb.ExecuteQuery("update Files set kstatus = 7 where rid =" & m_FileID)
        Else
            dadb.ExecuteQuery("update Files set kstatus = 8 where rid =" & m_FileID)
        End If
        ' Reloading refreshes the button text and the upload link to match the new status.
        GetFileDetails(m_FileID, m_Ver)
    End Sub


    Private Sub btndw_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btndw.Click
        PromptDownload()
    End Sub
End Class
