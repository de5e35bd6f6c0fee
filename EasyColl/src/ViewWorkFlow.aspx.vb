Imports System.Web.UI.WebControls

''' <summary>
''' Lists the workflow tasks that are waiting on the signed-in user, one table row per task, with
''' links to each task's details and history.
''' </summary>
Public Class ViewWorkFlow
    Inherits System.Web.UI.Page
    Protected WithEvents tblwf As System.Web.UI.WebControls.Table
    Protected WithEvents frmView As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Read from Session("UserID") on every load and pasted straight into the SQL text, so it must
    ''' be numeric.
    ''' </summary>
    Private m_intUserID As Integer
    Dim objda As DataAccess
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

    ''' <summary>
    ''' Runs on every request, postbacks included, because rows added in code to a Table are not
    ''' kept in view state and must be rebuilt each time.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        m_intUserID = Session("UserID")
        LoadPendingTasks()


    End Sub

    Private Sub LoadPendingTasks()
        objda = New DataAccess
        Dim dr As OleDb.OleDbDataReader
        ' UNION of two sets, both skipping statuses 5, 6 and 10: tasks whose next assignee is this
        ' user and that have an action-10 history row in the session's workspace, plus 'wt' tasks
        ' listing this user in cusers who has no history row on them yet. Commas are wrapped round
        ' cusers so ids match whole: cusers "3,12" becomes ",3,12,", which matches "%,12,%" but
        ' not user 2's "%,2,%".
        Dim sql As String = "SELECT WorkFlow.RID, WorkFlow.kFile, WorkFlow.cDesc, WorkFlow.cPriority, WorkFlow.iDueDate, WorkFlow.kNextAssignee" _
        & " FROM WorkFlow INNER JOIN WorkFlowHistory ON WorkFlow.RID = WorkFlowHistory.kWorkFlow" _
        & " WHERE(WorkFlow.kNextAssignee = " & m_intUserID & " And WorkFlowHistory.kAction = 10 and Workflow.kstatus not in (5,6,10) And Workflowhistory.kWorkspace =" & Session("WSID") & ") " _
        & " union select  WorkFlow.RID, WorkFlow.kFile, WorkFlow.cDesc, WorkFlow.cPriority,WorkFlow.iDueDate, WorkFlow.kNextAssignee from workflow where " _
        & " Workflow.kstatus not in (5,6,10) and ',' & workflow.cusers & ',' like '%," & m_intUserID & ",%' and workflow.ctype = 'wt' " _
        & " and " & m_intUserID & " not in (select kusers from workflowhistory where kworkflow = workflow.rid)"

        Try
            dr = objda.GetDataReader(sql)
            Dim counter As Integer = 1
            While dr.Read
                Dim tr As New TableRow
                tr.HorizontalAlign = HorizontalAlign.Center
                tr.VerticalAlign = VerticalAlign.Middle
                Dim i As Integer
                ' DivRem puts counter mod 2 into i; counter starts at 1, so rows 2, 4, 6… get the
                ' "gridbg" class.
                Math.DivRem(counter, 2, i)
                If i = 0 Then
                    tr.CssClass = "gridbg"
                End If
                counter += 1
                Dim tcPriority As New TableCell
                Dim tcOwner As New TableCell
                Dim tcDesc As New TableCell
                Dim tcDueDate As New TableCell
                Dim tcHistory As New TableCell

                tcPriority.Text = dr("cPriority")
                ' Each row makes its own owner lookup through General.getTaskOwner.
                tcOwner.Text = Server.HtmlEncode(General.getTaskOwner(dr("rid")))
                ' The description is cut to 40 characters and then HTML-encoded. ASP.NET reads
                ' query-string keys without regard to case, so the details page's "rid" lookup
                ' finds this RID.
                tcDesc.Text = "<a href=""ViewWorkFlowDetails.aspx?RID=" & dr("rid") & """>" & Server.HtmlEncode(General.LimitChars(dr("cDesc"), 40)) & "</a>"
                tcDueDate.Text = General.GetDateTime(dr("iDueDate"), "")
                tcHistory.Text = "<a href=""WFHistory.aspx?rid=" & dr("rid") & """>" & "Show" & "</a>"


                ' The order of these Add calls sets the column order.
                tr.Cells.Add(tcPriority)
                tr.Cells.Add(tcOwner)
                tr.Cells.Add(tcDesc)
                tr.Cells.Add(tcDueDate)
                tr.Cells.Add(tcHistory)
                tblwf.Rows.Add(tr)

            End While
        Catch ex As Exception
            General.LogError(ex)
        Finally
            ' dr stays Nothing if GetDataReader threw, so it is checked before Close.
            If Not dr Is Nothing Then dr.Close()
            objda = Nothing
        End Try
    End Sub

    Private Sub lnkfinished_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Response.Redirect("tasksStatus.aspx")
    End Sub
End Class
