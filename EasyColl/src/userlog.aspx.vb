Public Class viewlog
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents tblusers As System.Web.UI.WebControls.Table
    Protected WithEvents frmusers As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cmbUsers As System.Web.UI.WebControls.DropDownList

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
        If Not IsPostBack Then
            Dim objda As New DataAccess
            Dim objdr As OleDb.OleDbDataReader
            Try
                objda = New DataAccess
                objdr = objda.GetDataReader("select users.rid,Users.cfirstname +  ' ' + Users.clastname as cusername from users")
                cmbUsers.Items.Add(New ListItem("-none-", 0))
                While objdr.Read
                    cmbUsers.Items.Add(New ListItem(objdr.Item("cusername"), objdr.Item("rid")))
                End While
            Catch ex As Exception
                LogError(ex)
            Finally
                objda = Nothing
                If Not objdr Is Nothing Then objdr.Close()
            End Try

        End If

    End Sub

    Private Sub cmbUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUsers.SelectedIndexChanged
        Dim objda As New DataAccess
        Dim strSQl As String = "SELECT top 20 UserLog.RID, Users.cfirstname +  ' ' + Users.clastname as cusername,UserLog.iDate, UserLog.iTime, users.cemail, Workspaces.cName FROM (UserLog INNER JOIN Users ON UserLog.kuser = Users.RID) INNER JOIN Workspaces ON UserLog.kworkspace = Workspaces.RID where userlog.kuser = " & CInt(Val(cmbUsers.SelectedValue)) & " order by UserLog.RID desc"
        Dim objdr As OleDb.OleDbDataReader
        Dim intIndex As Integer
        Dim tblr As TableRow
        Dim tblCell_userName As TableCell
        Dim tblCell_Email As TableCell
        Dim tblCell_Date As TableCell
        Dim tblCell_WSName As TableCell
        Dim rmdr As Integer
        objdr = objda.GetDataReader(strSQl)
        intIndex = 1
        Try
            While objdr.Read
                tblr = New TableRow
                tblr.HorizontalAlign = HorizontalAlign.Center
                tblr.VerticalAlign = VerticalAlign.Top
                Math.DivRem(intIndex, 2, rmdr)
                If rmdr = 0 Then
                    tblr.CssClass = "gridbg"
                End If
                intIndex = intIndex + 1
                tblCell_userName = New TableCell
                tblCell_Email = New TableCell
                tblCell_Date = New TableCell
                tblCell_WSName = New TableCell
                tblCell_userName.Text = Server.HtmlEncode(objdr.Item("cusername"))
                tblCell_Email.Text = Server.HtmlEncode(objdr.Item("cemail"))
                tblCell_Date.Text = GetDateTime(objdr.Item("idate"), objdr.Item("itime"))
                tblCell_WSName.Text = Server.HtmlEncode(objdr.Item("cname"))
                tblr.Cells.Add(tblCell_userName)
                tblr.Cells.Add(tblCell_Email)
                tblr.Cells.Add(tblCell_Date)
                tblr.Cells.Add(tblCell_WSName)
                tblusers.Rows.Add(tblr)
            End While
        Catch ex As Exception
            LogError(ex)
        Finally
            objdr.Close()
            objda = Nothing
        End Try
    End Sub
End Class
