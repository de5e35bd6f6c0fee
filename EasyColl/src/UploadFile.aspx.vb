Imports System.IO

''' <summary>
''' Handles file uploads into a folder, either as a new file or as a new version of an existing one.
''' Page_Load reads folderid, ver and fileid from the query string on every request and disables
''' upload once 50 files exist while General.vals() is False. On click, SaveData runs in a fixed
''' order: it writes the Files row (new files only), then the FileHistory row, then builds the
''' storage path. FileUpload then saves the posted file and may send a notice. Because the database
''' rows are written before the disk save, a failed save leaves those rows in place.
''' </summary>
Public Class UploadFile
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Both ids are re-read from the query string on every request, postbacks included; m_FileID
    ''' stays 0 unless fileid is present, and 0 makes SaveData take the insert path.
    ''' </summary>
    Dim m_FolderID, m_FileID As Integer
    ''' <summary>
    ''' m_Date and m_Time are set once in SaveData and reused in both the FileHistory row and the
    ''' storage folder name, so the two always carry the same stamp.
    ''' </summary>
    Dim m_Date As String
    ''' <summary>
    ''' m_iVer above 0 marks a version upload: Page_Load locks the description, versioning and
    ''' notify controls, and FileUpload passes True to the email.
    ''' </summary>
    Dim m_iVer As Integer
    Dim m_Time As String
#Region " Web Form Designer Generated Code "

    Protected WithEvents lblloc As System.Web.UI.WebControls.Label
    Protected WithEvents chknotify As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents chkAllowVer As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents btnUpload As System.Web.UI.WebControls.Button
    Protected WithEvents txtDesc As System.Web.UI.WebControls.TextBox
    Protected uploadfile As System.Web.UI.HtmlControls.HtmlInputFile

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
        If EasyColl.General.vals() = False Then
            ' The count covers the whole Files table across all workspaces, not only the current
            ' one.
            If getTotalFileCount() >= 50 Then
                lblmsg.Text = "<br>Free version of TorteTia supports only 50 file uploads."
                btnUpload.Enabled = False
            End If
        End If
        m_FolderID = Request.QueryString("folderid")
        ' CheckName reads the folder id from ViewState rather than from m_FolderID.
        Me.ViewState.Add("FolderID", m_FolderID)
        m_iVer = Request.QueryString("ver")
        lblloc.Text = Server.HtmlEncode(EasyColl.General.GetFileLocation(m_FolderID))
        If m_iVer > 0 Then
            txtDesc.Enabled = False
            chkAllowVer.Disabled = True
            chknotify.Checked = True
            chknotify.Disabled = True
        End If
        ' Without fileid, m_FileID keeps its default of 0.
        If Not IsNothing(Request.QueryString("fileid")) Then
            m_FileID = Request.QueryString("fileid")
        End If

    End Sub

    ''' <summary>
    ''' OleDb errors during the Files insert are caught inside SaveData, so they return here with no
    ''' message shown.
    ''' </summary>
    Private Sub btnUpload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpload.Click
        Try
            SaveData()
        Catch ex As Exception
            EasyColl.General.LogError(ex)
            lblmsg.Text = "Failed to upload file"
        End Try
    End Sub
    ''' <summary>
    ''' Returns False when a Files row with this name exists in the same folder and workspace,
    ''' meaning rid came back above 0.
    ''' </summary>
    Private Function CheckName(ByVal strName) As Boolean
        Dim iCount As Integer
        Dim oDa As New DataAccess
        iCount = oDa.ExecuteScaler("select rid from Files where cName = '" _
            & Replace(strName, "'", "''") & "' and kfolder = " & Me.ViewState("FolderID") & " and kWorkspace = " & Session("WSID"))
        If iCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub SaveData()

		Dim iVer As Integer = 1
		' Strips any client path. For "C:\docs\a.txt" the last separator is at index 7, giving
		' "a.txt"; a bare name gives -1 + 1 = 0 and is kept whole.
		Dim strFile As String = uploadfile.PostedFile.FileName.Substring(uploadfile.PostedFile.FileName.LastIndexOfAny("\/") + 1)
        Dim iFileID As Integer ' Fileid
		Dim strUploadPath As String ' Physical Path 
		Dim strHistorySql As String
		Dim oDa As DataAccess
		If m_FileID = 0 Then ' Insert File
			'   If File Already Exists then return 
            If CheckName(strFile) = False Then
                lblmsg.Text = "A file already exist with the same name"
                Exit Sub
            End If
			' kStatus is 8 when the versioning box is checked and 7 when it is not.
			Dim strFileSql As String = "Insert into Files(cName,cDesc,kFolder,kStatus,kWorkspace) values('" _
				& Replace(strFile, "'", "''") & "','" & Replace(txtDesc.Text, "'", "''") & "'," & m_FolderID & "," & IIf(chkAllowVer.Checked = True, 8, 7) _
				& "," & Session("WSID") & ")"

			Try
				oDa = New DataAccess()
                oDa.ExecuteQuery(strFileSql)
			Catch ex As OleDb.OleDbException
                EasyColl.General.LogError(ex)
                Exit Sub
			End Try
			' Look for identity 
			iFileID = oDa.ExecuteScaler("Select max(rid) from Files where cName = ? and kFolder = ? and kWorkspace = ?", strFile, m_FolderID, Session("WSID"))
		Else
			oDa = New DataAccess()
			iFileID = m_FileID
			' A new version must keep the stored name exactly, with no case folding.
			Dim strName As String = oDa.ExecuteScaler("Select cname from Files where rid=" & iFileID)
			If strName <> strFile Then
				lblmsg.Text = "File name must be same as original file name."
				Exit Sub
			End If
			'Look if exit in the File
			iVer = oDa.ExecuteScaler("Select max(iVer) from FileHistory where kFiles=" & iFileID)
			iVer += 1
        End If ' Finished Adding to File

        m_Date = EasyColl.General.GetNumDate()
        m_Time = EasyColl.General.GetNumTime()
        strHistorySql = "Insert into FileHistory(kFiles,iVer,kUsers,kAction,iDate,iTime) values(" _
			& iFileID & "," & iVer & "," & Session("UserID") & "," & EasyColl.General.AppActions.UploadFile & "," & m_Date _
			& ",'" & m_Time & "')"

		oDa.ExecuteQuery(strHistorySql)
		oDa = Nothing
		' Folder 0 stores under the workspace directory itself. Otherwise the folder's location is
		' added, e.g. FilePath\ws\Docs\12_ followed by date and time for file 12, and the file
		' keeps its name inside that directory.
		If m_FolderID = 0 Then
			strUploadPath = EasyColl.General.FilePath & "\" & EasyColl.General.GetWorkspaceName(Session("WSID")) & "\" _
			& iFileID & "_" & m_Date & m_Time
		Else
			strUploadPath = EasyColl.General.FilePath & "\" & EasyColl.General.GetWorkspaceName(Session("WSID")) & "\" _
			& General.GetFileLocation(m_FolderID) & "\" & iFileID & "_" & m_Date & m_Time
		End If
		FileUpload(strUploadPath, strFile)
		' Passing False lets the request finish normally instead of ending it with an abort.
		Response.Redirect("ListFiles.aspx?folderid=" & m_FolderID, False)
	End Sub

	Private Sub FileUpload(ByVal strPath As String, ByVal strFileName As String)

		Try
			Dim objfile As System.Web.HttpPostedFile

			objfile = uploadfile.PostedFile
			' CreateDirectory does nothing if the directory exists, so repeat uploads into one
			' path do not fail.
			System.IO.Directory.CreateDirectory(DiskPath(strPath))
			objfile.SaveAs(DiskPath(strPath & "\" & strFileName))
            If chknotify.Checked = True Then
                If m_iVer > 0 Then
                    Emails.FileUploadEmail(Session("WSID"), strFileName, True)
                Else ' else is for new files
                    Emails.FileUploadEmail(Session("WSID"), strFileName, False)
                End If
            End If

        Catch Ex As Exception
            ' A failed notice leaves the stored file in place; a failed save goes back to the page.
            If Not System.IO.File.Exists(DiskPath(strPath & "\" & strFileName)) Then Throw
            EasyColl.General.LogError(Ex)
        Finally

		End Try

	End Sub

    ''' <summary>
    ''' Counts every Files row; Page_Load compares the result with 50.
    ''' </summary>
    Private Function getTotalFileCount() As Integer
        Dim iCount As Integer
        Dim oDa As New DataAccess
        iCount = oDa.ExecuteScaler("select count(rid) from Files")
        Return iCount
    End Function
End Class
