Imports System.Web.UI.WebControls

''' <summary>
''' Lists a file's history as a table built on the server. Rows come from FileHistory joined with
''' Users and Actions.
''' </summary>
Public Class FileHistory
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents tblFileHistory As System.Web.UI.WebControls.Table
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' ListHistory runs on every request, postbacks included, because rows added in code are not
    ''' restored from ViewState.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FileID As Integer
        FileID = Request.QueryString("fileid")
        ListHistory(FileID)
    End Sub

    Private Sub ListHistory(ByVal intFileID As Integer)
        Dim strSQL As String
        ' The inner joins drop any history row with no matching user or action. Rows are listed in
        ' FileHistory.Rid order.
        strSQL = "SELECT  (Users.cfirstname + ' ' + Users.clastname) as cUserName, FileHistory.iDate, FileHistory.iTime, [Actions].cName as ActionName,FileHistory.iVer FROM (FileHistory INNER JOIN Users ON FileHistory.kUsers = Users.RID) INNER JOIN Actions ON FileHistory.kAction = [Actions].RID where FileHistory.kFiles = " & intFileID & " order by FileHistory.Rid"
        Dim dadb As New DataAccess
        Dim dr As OleDb.OleDbDataReader
        Try
            dr = dadb.GetDataReader(strSQL)
            ' c starts at 1, so the 2nd, 4th and following even rows get the gridbg class.
            Dim c As Integer = 1

            While dr.Read
                Dim tr As New TableRow
                tr.HorizontalAlign = HorizontalAlign.Center
                tr.VerticalAlign = VerticalAlign.Middle
                If c Mod 2 = 0 Then tr.CssClass = "gridbg"
                c += 1

                Dim tcUsers As New TableCell
                Dim tcDate As New TableCell
                Dim tcver As New TableCell
                Dim tcAction As New TableCell
                Dim tcdwver As New TableCell

                tcUsers.Text = Server.HtmlEncode(dr("cUsername"))
                tcDate.Text = General.GetDateTime(dr("idate"), dr("itime"))
                tcver.Text = dr("iVer")
                tcAction.Text = dr("actionname")

                ' Only rows whose action name is exactly "UploadFile" get a link that opens
                ' FileDetails for that version. Other rows get an empty cell, so every row keeps
                ' five cells.
                If tcAction.Text = "UploadFile" Then
                    tcdwver.Text = "<a href=""FileDetails.aspx?fileid=" & intFileID & "&ver=" & dr("iVer") & """>View Version</a>"
                Else
                    tcdwver.Text = ""
                End If
                tr.Cells.Add(tcUsers)
                tr.Cells.Add(tcDate)
                tr.Cells.Add(tcver)
                tr.Cells.Add(tcAction)
                tr.Cells.Add(tcdwver)
                tblFileHistory.Rows.Add(tr)

            End While
        Catch ex As Exception
            LogError(ex)
        Finally
            ' dr is Nothing when the query itself threw.
            If Not dr Is Nothing Then dr.Close()
            dadb = Nothing
        End Try
    End Sub
End Class
