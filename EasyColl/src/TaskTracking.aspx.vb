Option Strict Off
Option Explicit On 

Imports OleDb
Imports System.Web.UI.WebControls

Public Class TaskTracking
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents tbltasktrack As System.Web.UI.WebControls.Table
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents btnArch As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelled As System.Web.UI.WebControls.Button

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Holds the session's UserID as an Integer; Page_Load sets it before the query in LoadTasks
    ''' uses it.
    ''' </summary>
    Private m_intUserID As Integer

    ''' <summary>
    ''' Page_Load runs on every request, including button postbacks, so LoadTasks fills the table
    ''' before a click handler runs. The workspace and user ids are copied into ViewState because
    ''' the click handlers read them from there rather than from Session.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_intUserID = CType(Session.Item("UserID"), Integer)
        ViewState.Add("intWSID", Session("WSID"))
        ViewState.Add("intUserID", Session("UserID"))
        LoadTasks()
    End Sub

    Private Sub LoadTasks()
        Dim objReader As OleDbDataReader
        Dim objData As New DataAccess
        ' Selects workflows that have a history row with kaction 10 for this user in this
        ' workspace. The inner condition workflow.kstatus <> 6 refers to the outer WorkFlow row,
        ' so tasks with status 6 (the status btnCancelled writes) drop off the list. The inner
        ' join to Status supplies the status name.
        Dim strSQL As String = "SELECT WorkFlow.RID, WorkFlow.cDesc, WorkFlow.cPriority, WorkFlow.iDueDate, Status.cName " & _
            "FROM WorkFlow INNER JOIN Status ON WorkFlow.kStatus = Status.RID where workflow.rid in " & _
            "(select kworkflow from workflowhistory where workflowhistory.kworkspace = " & Session("WSID") & " and  kusers = " & m_intUserID & " and kaction=10 and workflow.kstatus <> 6)"
        Try
            objReader = objData.GetDataReader(strSQL)
            Dim intRowCount As Integer = 1
            While objReader.Read()
                Dim objRow1 As New TableRow
                objRow1.HorizontalAlign = HorizontalAlign.Center
                objRow1.VerticalAlign = VerticalAlign.Middle
                Dim iIndex As Integer
                ' intRowCount starts at 1, so the remainder is 0 on the 2nd, 4th, 6th row, and so
                ' on; those rows get the gridbg shading.
                Math.DivRem(intRowCount, 2, iIndex)
                If (iIndex = 0) Then
                    objRow1.CssClass = "gridbg"
                End If
                intRowCount = intRowCount + 1
                ' In VB, As New on a multi-variable Dim gives each of the six variables its own
                ' TableCell.
                Dim objCell, objCell1, objCell2, objCell3, objCell4, objCell5 As New TableCell
                ' Every checkbox shares the name chkrow, so checked boxes post back as one
                ' comma-separated value such as "3,7". The click handlers split that value.
                objCell.Text = "<input type=""checkbox"" name=""chkrow"" class=""chkbox"" value=" & objReader("rid") & ">"
                objCell1.Text = objReader("cPriority")
                ' LimitChars shortens the description to 40, and the result is HTML-encoded before
                ' it goes into the link.
                objCell2.Text = "<a href=""ViewWorkFlowDetails.aspx?RID=" & objReader("rid") & """>" & Server.HtmlEncode(Convert.ToString(LimitChars(objReader("cDesc"), 40))) & "</a>"
                objCell3.Text = GetDateTime(objReader("iDueDate"), "")
                ' Completed is shown in green and InProcess in red; any other status name is
                ' written as plain text.
                If (objReader("cName") = "Completed") Then
                    objCell4.Text = "<font color=""green"">" & objReader("cName") & "</font>"
                ElseIf (objReader("cName") = "InProcess") Then
                    objCell4.Text = "<font color=""red"">" & objReader("cName") & "</font>"
                Else
                    objCell4.Text = objReader("cName")
                End If
                objCell5.Text = "<a href=""WFHistory.aspx?rid=" & objReader("rid") & """>Show</a>"
                objRow1.Cells.Add(objCell)
                objRow1.Cells.Add(objCell1)
                objRow1.Cells.Add(objCell2)
                objRow1.Cells.Add(objCell3)
                objRow1.Cells.Add(objCell4)
                objRow1.Cells.Add(objCell5)
                tbltasktrack.Rows.Add(objRow1)
            End While
        Catch ex As Exception
            LogError(ex)
        Finally
            If Not objReader Is Nothing Then objReader.Close()
            objData = Nothing
        End Try
    End Sub

    Private Sub btnArch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnArch.Click
        Dim objDa As New DataAccess
        ' Split on commas yields one rid string per checked box, and Val reads its leading digits.
        ' With no box checked, Split returns a single empty string, which Val turns into 0.
        For Each strRid As String In Split(Request.Form("chkrow"), ",")
            Dim intrid As Integer = Val(strRid)
            objDa.ExecuteQuery("Update WorkFlow set kstatus = 10 where rid = " & intrid)
            ' The history row records action 14 with the comment 'Archived'. The date is inserted
            ' unquoted, while the time from GetNumTime is quoted as text.
            Dim strSQL As String = "Insert into WorkFlowHistory (kWorkflow,KWorkspace,kUsers,kAction,cComments,iDate,iTime) values (" & intrid & "," & ViewState("intWSID") & "," & ViewState("intUserID") & ",14,'Archived'," & GetNumDate() & ",'" & GetNumTime() & "')"
            objDa.ExecuteQuery(strSQL)
        Next
        objDa = Nothing
        ' Redirecting reloads the page with a fresh request, so LoadTasks rebuilds the list from
        ' the updated rows.
        Response.Redirect("TaskTracking.aspx")
    End Sub

    ''' <summary>
    ''' Mirrors btnArch_Click but sets status 6 and logs action 13 'Cancelled'. Because LoadTasks
    ''' excludes status 6, the cancelled tasks vanish after the redirect.
    ''' </summary>
    Private Sub btnCancelled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelled.Click
        Dim objDa As New DataAccess
        For Each strRid As String In Split(Request.Form("chkrow"), ",")
            Dim intRid As Integer = Val(strRid)
            objDa.ExecuteQuery("Update WorkFlow set kstatus = 6 where rid = " & intRid)
            Dim strSQL As String = "Insert into WorkFlowHistory (kWorkflow,KWorkspace,kUsers,kAction,cComments,iDate,iTime) values (" & intRid & "," & ViewState("intWSID") & "," & ViewState("intUserID") & ",13,'Cancelled'," & GetNumDate() & ",'" & GetNumTime() & "')"
            objDa.ExecuteQuery(strSQL)
        Next
        objDa = Nothing
        Response.Redirect("TaskTracking.aspx")
    End Sub

End Class
