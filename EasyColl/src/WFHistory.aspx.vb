Imports System.Web.UI.WebControls

Public Class WFHistory
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Dim intWFID As Integer = CInt(Request.QueryString("rid"))
        ListHistory(intWFID)
    End Sub
    Private Sub ListHistory(ByVal intWFID As Integer)

        Dim sql As String = "SELECT WorkFlowHistory.RID, WorkFlow.RID as WFID, " _
        & " (Users.cfirstname + ' ' +  Users.clastname) as cusername, WorkFlowHistory.iDate, WorkFlowHistory.iTime, Actions.cName, WorkFlowHistory.cComments" _
        & " FROM (((WorkFlow INNER JOIN WorkFlowHistory ON WorkFlow.RID = WorkFlowHistory.kWorkFlow) " _
        & "INNER JOIN Users ON WorkFlowHistory.kUsers = Users.RID) INNER JOIN Actions ON WorkFlowHistory.kAction = Actions.RID) " _
        & " where WorkFlow.RID = " & intWFID
        'NOTE: Although it is used for file history, the column names should be the same 
        'which is why the same function is being used
        Dim objda As New DataAccess
        Dim dr As OleDb.OleDbDataReader


        Try
            dr = objda.GetDataReader(sql)
            Dim counter As Integer = 1
            While dr.Read
                Dim tr As New TableRow
                tr.HorizontalAlign = HorizontalAlign.Center
                tr.VerticalAlign = VerticalAlign.Middle
                Dim i As Integer
                Math.DivRem(counter, 2, i)
                If i = 0 Then
                    tr.CssClass = "gridbg"
                End If
                counter += 1

                'creating the cells in the row
                Dim tcUser As New TableCell
                Dim tcDate As New TableCell
                Dim tcAction As New TableCell
                Dim tcComments As New TableCell

                tcUser.Text = Server.HtmlEncode(CFN(dr("cusername")))
                tcDate.Text = General.GetDateTime(dr("idate"), dr("itime"))
                tcAction.Text = dr("cname")

                tcComments.Text = Server.HtmlEncode(CFN(dr("cComments")))

                'now adding 4 cells in the row
                tr.Cells.Add(tcUser)
                tr.Cells.Add(tcDate)
                tr.Cells.Add(tcAction)
                tr.Cells.Add(tcComments)

                tblFileHistory.Rows.Add(tr)
            End While

        Catch ex As Exception
            General.LogError(ex)
        Finally
            If Not dr Is Nothing Then dr.Close()
            objda = Nothing
        End Try

    End Sub

End Class
