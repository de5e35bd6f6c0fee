Option Strict Off
Option Explicit On 

Imports OleDb
Imports System.Web.UI.WebControls

''' <summary>
''' Lists every workflow this user has a kaction 10 history entry for in the session workspace,
''' whatever its status, with links to details and history.
''' </summary>
Public Class TasksStatus
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents tblwf As System.Web.UI.WebControls.Table
    Protected WithEvents frmView As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private m_intUserID As Integer
    ''' <summary>
    ''' LoadPendingTasks creates a new DataAccess in this field on each call, and the Finally block
    ''' clears it again.
    ''' </summary>
    Private objda As DataAccess

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_intUserID = CType(Session.Item("UserID"), Integer)
        LoadPendingTasks()

    End Sub

    Private Sub LoadPendingTasks()
        objda = New DataAccess
        ' The status name comes from a scalar subquery rather than a join. A workflow whose
        ' kstatus has no Status row therefore still appears, with a null cStatus. Unlike
        ' TaskTracking, this query applies no filter on status 6.
        Dim objreader As OleDbDataReader
        Dim strSQL As String = "SELECT WorkFlow.RID, WorkFlow.kFile, WorkFlow.cDesc, WorkFlow.cPriority, WorkFlow.iDueDate, WorkFlow.kNextAssignee, (select status.cname from status where rid = workflow.kstatus) as cStatus" & _
        " FROM WorkFlow where workflow.rid in " & _
        " (select workflowhistory.kworkflow " & _
        " from workflowhistory where workflowhistory.kusers = " & m_intUserID & _
        " and workflowhistory.kaction = 10 and workflowhistory.kworkspace = " & Session("WSID") & ")"

        Try
            objreader = objda.GetDataReader(strSQL)
            Dim intRowCount As Integer = 1
            While objreader.Read()
                Dim objRow1 As New TableRow
                objRow1.HorizontalAlign = HorizontalAlign.Center
                objRow1.VerticalAlign = VerticalAlign.Middle
                Dim iIndex As Integer
                ' Same alternation as TaskTracking: counting starts at 1, so even-numbered rows
                ' receive gridbg.
                Math.DivRem(intRowCount, 2, iIndex)
                If (iIndex = 0) Then
                    objRow1.CssClass = "gridbg"
                End If
                intRowCount = intRowCount + 1
                ' Cells are added in the order priority, status, description link, due date,
                ' history link, which does not follow the variable numbering.
                Dim objCell0, objCell1, objCell2, objCell5, objCell3 As New TableCell
                objCell0.Text = objreader("cPriority")
                objCell1.Text = objreader("cstatus")
                ' The description is cut by LimitChars to 40 and HTML-encoded. The RID goes into
                ' the link unencoded.
                objCell2.Text = "<a href=""ViewWorkFlowDetails.aspx?RID=" & objreader("rid") & """>" & Server.HtmlEncode(Convert.ToString(LimitChars(objreader("cDesc"), 40))) & "</a>"
                objCell5.Text = GetDateTime(objreader("iDueDate"), "")
                objCell3.Text = "<a href=""WFHistory.aspx?rid=" & objreader("rid") & """>Show</a>"


                objRow1.Cells.Add(objCell0)
                objRow1.Cells.Add(objCell1)
                objRow1.Cells.Add(objCell2)
                objRow1.Cells.Add(objCell5)
                objRow1.Cells.Add(objCell3)
                tblwf.Rows.Add(objRow1)
            End While
        Catch ex As Exception
            ' Errors are logged and swallowed, leaving any rows already added in tblwf.
            LogError(ex)
        Finally
            ' The reader is closed whether or not reading finished; it stays Nothing if
            ' GetDataReader threw.
            If Not objreader Is Nothing Then objreader.Close()
            objda = Nothing
        End Try
    End Sub
End Class
