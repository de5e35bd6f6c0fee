Imports System.Web.UI.WebControls

Public Class userlist
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents dgUsers As System.Web.UI.WebControls.DataGrid
    Protected WithEvents tblusers As System.Web.UI.WebControls.Table
    Protected WithEvents frmUsers As System.Web.UI.HtmlControls.HtmlForm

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
        'load table with pending users list and checkbox
        Dim dtr As OleDb.OleDbDataReader
        Dim da As New DataAccess
        Dim strsql As String = "Select rid,cemail,cfirstname,clastname from Users where kstatus = (select rid from status where cName='Pending' and cType='User') and kRoles <> 1"
        Try

            dtr = da.GetDataReader(strsql)
            Dim r As Integer = 1
            While dtr.Read
                Dim tr As New TableRow
                tr.HorizontalAlign = HorizontalAlign.Center
                tr.VerticalAlign = VerticalAlign.Middle
                Dim g As Integer = 0
                Math.DivRem(r, 2, g)
                If g = 0 Then
                    tr.CssClass = "gridbg"
                End If
                r = r + 1
                Dim tcchk, tcLnk, tcLname, tcEmail As New TableCell
                tcchk.Text = "<input type=""checkbox"" name=""chkrow"" class=""chkbox"" value=" & dtr.Item("rid") & ">"
                tcLnk.Text = "<a href=""userdetail.aspx?RID=" & dtr.Item("rid") & """>" & Server.HtmlEncode(CFN(dtr.Item("cfirstname"), "")) & "</a>"
                tcLname.Text = Server.HtmlEncode(CFN(dtr.Item("clastname"), ""))
                tcEmail.Text = Server.HtmlEncode(CFN(dtr.Item("cemail"), ""))

                tr.Cells.Add(tcchk)
                tr.Cells.Add(tcLnk)
                tr.Cells.Add(tcLname)
                tr.Cells.Add(tcEmail)
                tblusers.Rows.Add(tr)
            End While

        Catch ex As Exception
            General.LogError(ex)
        Finally
            da = Nothing
            If Not dtr Is Nothing Then dtr.Close()
        End Try

    End Sub
End Class
