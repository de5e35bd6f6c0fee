Imports System.Web.UI.WebControls

Public Class ListWorkSpace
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
        ' The delete links carry a key of this session, so a link made elsewhere deletes nothing.
        If Session("delkey") Is Nothing Then Session("delkey") = Guid.NewGuid().ToString("N")
        If Not IsNothing(Request.QueryString().Item("delrid")) AndAlso Request.QueryString("key") = Session("delkey") Then
            DeleteWorkspace(CInt(Request.QueryString().Item("delrid")))
        End If
        Dim WSDR As OleDb.OleDbDataReader
        Dim odw As New DataAccess
        Dim sql As String = "Select rid,cname,cdesc from Workspaces"
        WSDR = odw.GetDataReader(sql)
        Dim trn As Integer = 1
        Dim evn As Integer
        Try
            While WSDR.Read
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

                tc1.Text = "<input type=""checkbox"" name=""chkrow"" class=""chkbox"" value=" & WSDR.Item("rid") & ">"
                tc2.Text = Server.HtmlEncode(CFN(WSDR.Item("cname"), ""))
                tc3.Text = Server.HtmlEncode(CFN(WSDR.Item("cdesc"), ""))
                tc4.Text = "<a href=""ListWorkspace.aspx?delrid=" & WSDR.Item("rid") & "&key=" & Session("delkey") & """>Delete</a>"


                tr.Cells.Add(tc1)
                tr.Cells.Add(tc2)
                tr.Cells.Add(tc3)
                tr.Cells.Add(tc4)

                Me.dgws.Rows.Add(tr)
            End While

        Catch ex As Exception
            LogError(ex)
        Finally
            WSDR.Close()
            odw = Nothing
        End Try
    End Sub

    Private Sub DeleteWorkspace(ByVal delrid As Integer)
        Dim odw As New DataAccess
        Dim tstrid As Integer = 0
        tstrid = CInt(odw.ExecuteScaler("select top 1 rid from Files where kworkspace = " & delrid))
        If tstrid > 0 Then
            Me.lblmsg.Text = "Workspace cannot be deleted. Workspace is not empty."
        Else
            Dim qrystr As String = "delete from workspaces where RID = " & delrid
            odw.ExecuteQuery(qrystr)
        End If
        odw = Nothing
    End Sub
End Class
