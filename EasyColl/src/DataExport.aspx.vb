Imports System.Configuration
Imports OleDb
Imports System.IO
Imports System.Web.UI.WebControls
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Page that fills a folder list for the session's workspace and, on download, zips files from the
''' chosen folder's subfolders and streams the zip to the browser.
''' </summary>
Public Class DataExport
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents btndownload As System.Web.UI.WebControls.Button
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Each item's text is a folder path of up to three levels joined by backslashes, and its value
    ''' is that folder's rid, which btnDownload_Click reads back.
    ''' </summary>
    Protected WithEvents cmbfolders As System.Web.UI.WebControls.DropDownList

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
        If IsPostBack = False Then
            ' Filled only on the first request, so postbacks keep the items from view state
            ' without adding them twice.
            Call fillAllFolders()
        End If
    End Sub

    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btndownload.Click
        Dim strPath As String = ConfigurationSettings.AppSettings.Get("FilesPath")
        Dim intFolderID As Integer = cmbfolders.SelectedValue
        ' Joins the FilesPath setting, GetWorkspaceName for the session's WSID and GetFileLocation
        ' for the chosen rid with backslashes.
        strPath = strPath & "\" & GetWorkspaceName(Session("WSID")) & "\" & GetFileLocation(intFolderID)

        Try
            ' The zip always goes to the same name under DataExportPath, so each export overwrites
            ' the one before it.
            CreateZip(DiskPath(strPath), DiskPath(ConfigurationSettings.AppSettings.Get("DataExportPath") & "\TorteTia_Data.zip"))
        Catch ex As Exception
            LogError(ex)
        Finally

        End Try
    End Sub

    Private Sub CreateZip(ByVal strFolderPath As String, ByVal strOutputPath As String)
        Dim files() As String
        Dim Folders() As String
        ' A missing folder is treated as having no subfolders, so the user gets the message below
        ' instead of an exception.
        If Directory.Exists(strFolderPath) Then Folders = Directory.GetDirectories(strFolderPath) Else Folders = New String() {}
        If Folders.Length = 0 Then
            lblmsg.Text = "No files found under the folder"
            Exit Sub
        End If
        Dim strFileName As String
        Dim crc As New ICSharpCode.SharpZipLib.Checksums.Crc32()
        Dim currdir As String
        ' File.Create truncates any existing file at this path; the stream owns that file until it
        ' is closed below.
        Dim ZipStream As New ZipOutputStream(File.Create(strOutputPath))
        ZipStream.SetLevel(6)
        Dim buffer As Byte()
        Dim entry As ZipEntry
        Dim fs As FileStream
        Dim ex As Exception
        ' Only the first file of each immediate subfolder is added; files sitting directly in the
        ' chosen folder are not read.
        For Each currdir In Folders
            files = Directory.GetFiles(currdir)
            Try
                ' A subfolder with no files makes files(0) throw, and the empty Catch skips that
                ' subfolder.
                fs = File.OpenRead(files(0))
                ' ReDim with an upper bound of Length - 1 gives exactly Length bytes, for example
                ' 1000 bytes for bound 999, and an empty array for an empty file.
                ReDim buffer(fs.Length - 1)
                fs.Read(buffer, 0, buffer.Length)

                ' The entry name is the full path returned by GetFiles, not just the file name.
                entry = New ZipEntry(files(0))
                entry.DateTime = DateTime.Now
                entry.Size = fs.Length
                fs.Close()
                crc.Reset()
                crc.Update(buffer)
                ' The CRC and size are set before PutNextEntry so the entry header is written with
                ' them.
                entry.Crc = crc.Value
                ZipStream.PutNextEntry(entry)
                ZipStream.Write(buffer, 0, buffer.Length)
            Catch ex
            End Try
        Next
        ' Finish writes the zip's central directory, and Close releases the file so WriteFile can
        ' read it.
        ZipStream.Finish()
        ZipStream.Close()
        strFileName = Path.GetFileName(strOutputPath)
        Response.ContentType = "application/octet-stream"
        Response.AddHeader("Content-Disposition", "attachment; filename=""" & strFileName & """")
        Response.Flush()
        Response.WriteFile(strOutputPath)
        ' Ends the response here so no page markup is appended after the zip bytes.
        Response.End()
    End Sub

    Private Sub fillAllFolders()
        Dim objDatareader As OleDbDataReader
        Dim objDatareader1 As OleDbDataReader
        Dim objDatareader2 As OleDbDataReader
        Dim objDataAccess As New DataAccess
        Dim strQuery As String
        Try
            ' Top-level folders of the workspace have kparent 0; the two nested queries add their
            ' children and grandchildren directly below each parent.
            strQuery = "select rid,cname from Folders where kparent=0 and kWorkspace = " & Session("WSID")
            objDatareader = objDataAccess.GetDataReader(strQuery)
            Do While objDatareader.Read = True
                cmbfolders.Items.Add(New ListItem(objDatareader("cname"), objDatareader("rid")))
                strQuery = "select rid,cname from Folders where kparent=" & objDatareader("rid")
                objDatareader1 = objDataAccess.GetDataReader(strQuery)
                Do While objDatareader1.Read = True
                    cmbfolders.Items.Add(New ListItem(objDatareader("cname") & "\" & objDatareader1("cname"), objDatareader1("rid")))
                    strQuery = "select rid,cname from Folders where kparent=" & objDatareader1("rid")
                    objDatareader2 = objDataAccess.GetDataReader(strQuery)
                    Do While objDatareader2.Read = True
                        cmbfolders.Items.Add(New ListItem(objDatareader("cname") & "\" & objDatareader1("cname") & "\" & objDatareader2("cname"), objDatareader2("rid")))
                    Loop
                    objDatareader2.Close()
                Loop
                objDatareader1.Close()
            Loop
            objDatareader.Close()
        Catch ex As Exception
            LogError(ex)
        Finally
            objDataAccess = Nothing
        End Try
    End Sub
End Class
