Imports System.Web.UI.WebControls

Public Class Authenticated
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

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
        Dim dtr As OleDb.OleDbDataReader
        Dim odw As New DataAccess
        Dim sql As String = "Select rid,cemail,cfirstname,clastname from Users where kstatus = (select rid from status where cName='Authenticated' and cType='User') and kRoles <> 1"
        dtr = odw.GetDataReader(sql)
        Dim trn As Integer = 1
        Dim evn As Integer

        Try
            While dtr.Read
                Dim tr As New TableRow
                tr.HorizontalAlign = HorizontalAlign.Center
                tr.VerticalAlign = VerticalAlign.Middle

                Math.DivRem(trn, 2, evn)
                If evn = 0 Then
                    tr.CssClass = "gridbg"
                End If
                trn = trn + 1
                Dim tc1 As New TableCell
                Dim tc2 As New TableCell
                Dim tc3 As New TableCell
                Dim tc4 As New TableCell

                tc1.Text = "<input type=""checkbox"" name=""chkrow"" class=""chkbox"" value=" & dtr.Item("rid") & ">"
                tc2.Text = "<a href=""userdetail.aspx?RID=" & dtr.Item("rid") & """>" & Server.HtmlEncode(CFN(dtr.Item("cfirstname"), "")) & "</a>"
                tc3.Text = Server.HtmlEncode(CFN(dtr.Item("clastname"), ""))
                tc4.Text = Server.HtmlEncode(CFN(dtr.Item("cemail"), ""))

                tr.Cells.Add(tc1)
                tr.Cells.Add(tc2)
                tr.Cells.Add(tc3)
                tr.Cells.Add(tc4)

                Me.tblusers.Rows.Add(tr)
            End While

        Catch ex As Exception
            LogError(ex)
        Finally
            dtr.Close()
            odw = Nothing
        End Try
    End Sub

End Class
