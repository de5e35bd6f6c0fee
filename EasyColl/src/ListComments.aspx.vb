Imports System.Web.UI.WebControls

''' <summary>
''' Shows the comments on one version of a file as a table, newest first, and sends the user on to a
''' posting page. Page_Load reads FileID and Ver from the query string and UserID from the session
''' into fields, fills tblComm through ListComment, and shows the encoded file name. These fields
''' are reset on every request, so Page_Load must run before btnpost_Click, which builds its
''' redirect from them.
''' </summary>
Public Class ListComments
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblfilename As System.Web.UI.WebControls.Label
    Protected WithEvents tblComm As System.Web.UI.WebControls.Table
    Protected WithEvents frmListComments As System.Web.UI.HtmlControls.HtmlForm
    Private intFileID As Integer
    Private intVer As Integer
    Private intUserID As Integer

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Protected WithEvents btnpost As System.Web.UI.WebControls.Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        intFileID = Request.QueryString("FileID")
        intVer = Request.QueryString("Ver")
        intUserID = Session("UserID")
        ' There is no IsPostBack check, so the table is rebuilt on every request, including the
        ' post that fires btnpost_Click.
        ListComment(intFileID, intVer)
        lblfilename.Text = Server.HtmlEncode(GetFileName(intFileID))
    End Sub

    Private Sub ListComment(ByVal intFileID As Integer, ByVal intVer As Integer)
        Dim sqlstr As String
        ' A version of 0 uses the highest iVer in FileHistory for the file. For example, FileID=5
        ' with Ver=0 lists the comments on file 5's newest version, while Ver=2 lists only the
        ' comments on version 2.
        If intVer = 0 Then
            sqlstr = "SELECT Comments.cMessage, (Users.cfirstname + ' ' + Users.clastname) as cUserName, Comments.iDate, Comments.iTime FROM Comments INNER JOIN Users ON Comments.kUsers = Users.RID where kFile = " & intFileID & " and iVer= (select max(iVer) from FileHistory where kfiles= " & intFileID & ") order by Comments.Rid desc"
        Else
            sqlstr = "SELECT Comments.cMessage, (Users.cfirstname + ' ' + Users.clastname) as cUserName, Comments.iDate, Comments.iTime FROM Comments INNER JOIN Users ON Comments.kUsers = Users.RID where kFile = " & intFileID & " and iVer= " & intVer & " order by Comments.Rid desc"
        End If
        Dim dr As OleDb.OleDbDataReader
        Dim dbAccess As New DataAccess

        Try
            dr = dbAccess.GetDataReader(sqlstr)
            Dim i As Integer = 1
            While dr.Read
                Dim trCml As New TableRow
                trCml.HorizontalAlign = HorizontalAlign.Center
                trCml.VerticalAlign = VerticalAlign.Middle

                Dim tdMsg As TableCell
                Dim tdDate As TableCell
                Dim tdFrom As TableCell

                Dim m As Integer
                ' The rows alternate because i starts at 1. The remainder is 0 on the 2nd, 4th and
                ' 6th rows, and those rows get the gridbg class.
                Math.DivRem(i, 2, m)

                If m = 0 Then trCml.CssClass = "gridbg"
                i = i + 1

                tdMsg = New TableCell
                tdDate = New TableCell
                tdFrom = New TableCell
                ' The message and author are HTML-encoded here because a TableCell renders its
                ' Text as markup without encoding it.
                tdMsg.Text = Server.HtmlEncode(CStr(dr("cMessage")))
                tdDate.Text = GetDateTime(CStr(dr("idate")), CStr(dr("itime")))
                tdFrom.Text = Server.HtmlEncode(CStr(dr("cusername")))
                trCml.Cells.Add(tdMsg)
                trCml.Cells.Add(tdDate)
                trCml.Cells.Add(tdFrom)
                tblComm.Rows.Add(trCml)
            End While
        Catch ex As Exception
            LogError(ex)
        Finally
            ' dr stays Nothing if GetDataReader throws, which is why it is checked before it is
            ' closed.
            If Not dr Is Nothing Then dr.Close()
            dbAccess = Nothing
        End Try
    End Sub

    Private Sub btnpost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnpost.Click
        ' The redirect carries the file, version and user values that Page_Load read on this same
        ' request.
        Response.Redirect("PostComments.aspx?FileID=" & intFileID & "&Ver=" & intVer & "&UserID=" & intUserID)
    End Sub
End Class
