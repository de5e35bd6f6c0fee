Imports System.Web.UI.WebControls

''' <summary>
''' Shows one workflow task, offers its users as the next assignee, and records a forward or revert
''' in WorkFlowHistory.
''' </summary>
Public Class ViewWorkFlowDetails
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

    ''' <summary>
    ''' Loads only on the first request. The task id and user id go into ViewState so the button
    ''' handlers can use them on postback.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If IsPostBack = False Then


            Dim objda As New DataAccess

            Dim intWFID As Integer
            ' A missing or non-numeric rid leaves intWFID at 0, so the query then looks for RID 0.
            Integer.TryParse(Request.QueryString("rid"), intWFID)
            ViewState.Add("intWFID", intWFID)
            ViewState.Add("intUserID", Session("UserID"))


            Dim dr1 As OleDb.OleDbDataReader
            Dim sql1 As String = "SELECT WorkFlow.RID, Workflow.ctype, WorkFlow.kFile, WorkFlow.cDesc,WorkFlow.cPriority, WorkFlow.iDueDate, WorkFlow.cusers,WorkFlow.kNextAssignee," & _
            " (select users.cfirstname + ' ' + users.clastname from users where users.rid = WorkFlow.kNextAssignee) as naname" & _
            " FROM WorkFlow" & _
            " WHERE WorkFlow.RID=" & ViewState("intWFID")

            Try
                dr1 = objda.GetDataReader(sql1)
                While dr1.Read

                    Me.lblprio.Text = dr1("cPriority")

                    Me.lbldoc.Text = "<img src=""" & General.GetFileIcon(General.GetFileName(dr1("kFile"))) & """> " & _
                    "<a href=""FileDetails.aspx?fileid=" & dr1("kfile") & "&from=task"">" & Server.HtmlEncode(General.GetFileName(dr1("kfile"))) & "</a>"

                    Me.txtdesc.Text = dr1("cDesc")

                    Me.lblduedate.Text = General.GetDateTime(dr1("iDueDate"), "")

                    Dim dr As OleDb.OleDbDataReader
                    Dim sql As String
                    Dim intCount As Integer

                    ' cusers is used as a comma-separated id list inside IN, for example "3,7,12".
                    ' If it is empty the SQL fails, and the Catch below logs the error.
                    sql = "select users.rid,(users.cfirstname + ' ' + users.clastname) as cname from users where users.rid in (" & dr1("cusers") & ")"


                    dr = objda.GetDataReader(sql)
                    While dr.Read

                        ' Items come in reader order, because the query has no ORDER BY.
                        Me.cmbNext.Items.Add(New ListItem(dr("cname"), dr("rid")))

                        intCount = intCount + 1
                    End While
                    dr.Close()
                    Dim i As Integer
                    ' Preselects the user after the current assignee. With items 3, 7, 12 and
                    ' assignee 7 (index 1), 12 is selected. If the assignee is the last item, the
                    ' list becomes only "-none-" with value 0, which later closes the task.
                    For i = 0 To Me.cmbNext.Items.Count - 1

                        If dr1("kNextAssignee") = Me.cmbNext.Items(i).Value Then
                            ' Clearing first means only one item is selected when the next one is
                            ' set.
                            Me.cmbNext.ClearSelection()
                            If i = Me.cmbNext.Items.Count - 1 Then
                                lblchknext.Visible = False
                                ' This happens only at the last index, so the loop ends and never
                                ' reads the shortened list.
                                Me.cmbNext.Items.Clear()
                                Me.cmbNext.Items.Add(New ListItem("-none-", "0"))
                            Else
                                Me.cmbNext.Items(i + 1).Selected = True
                            End If

                        End If

                    Next

                    If dr1("ctype") = "wt" Then
                        lblchknext.Enabled = False
                        btnrevert.Enabled = False
                    End If
                    ' Only the current assignee, or any user of a work task, forwards or reverts it.
                    If dr1("kNextAssignee") <> Session("UserID") And Not (dr1("ctype") = "wt" And Array.IndexOf(Split(dr1("cusers"), ","), CStr(Session("UserID"))) >= 0) Then
                        ' These disabled states are checked again at the top of both click
                        ' handlers.
                        btnApprove.Enabled = False
                        btnrevert.Enabled = False
                    End If
                End While
            Catch ex As Exception
                General.LogError(ex)
            Finally
                If Not dr1 Is Nothing Then dr1.Close()
                objda = Nothing
            End Try

        End If


    End Sub

    Private Sub viewcomm_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Response.Redirect("ViewHistory.aspx?")
    End Sub

    Private Sub btnApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApprove.Click
        ' The Enabled state survives postbacks in view state, so a click on a disabled button does
        ' nothing.
        If Not btnApprove.Enabled Then Exit Sub
        Dim objda As New DataAccess
        Dim sql As String
        ' Value 0 comes from the "-none-" item. It clears the assignee and sets status 5. Any
        ' other value only changes the assignee.
        If Me.cmbNext.SelectedValue = 0 Then
            sql = "Update WorkFlow set kNextAssignee =0,kstatus=5 where RID =" & CInt(ViewState("intWFID"))
        Else
            sql = "Update WorkFlow set kNextAssignee =" & CInt(Me.cmbNext.SelectedValue) & " where RID =" & CInt(ViewState("intWFID"))
        End If

        objda.ExecuteQuery(sql)
        ' Writes history action 11 with workspace 1. Quotes in the comment are doubled for the SQL
        ' literal, so "it's" is stored through "it''s". The time is quoted but the date is not.
        sql = "Insert into WorkFlowHistory (kWorkflow,KWorkspace,kUsers,kAction,cComments,iDate,iTime) values (" & CInt(ViewState("intWFID")) & "," & 1 & "," & ViewState("intUserID") & ",11" & ",'" & Replace(Trim(txtcomm.Text), "'", "''") & "'," & General.GetNumDate & ",'" & General.GetNumTime & "')"

        objda.ExecuteQuery(sql)
        Me.lblmsg.Text = "Task Forwarded"
        objda = Nothing
        ' Both buttons are disabled after one action, so the same page cannot record a second
        ' forward or revert.
        Me.btnApprove.Enabled = False
        Me.btnrevert.Enabled = False
    End Sub

    Private Sub btnrevert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnrevert.Click
        If Not btnrevert.Enabled Then Exit Sub
        Dim objda As New DataAccess
        Dim sql As String

        ' A revert reassigns the task to the user in cmbNext, like a forward, but never changes
        ' the status. Its history row uses action 12.
        sql = "Update WorkFlow set kNextAssignee =" & CInt(Me.cmbNext.SelectedValue) & " where RID =" & CInt(ViewState("intWFID"))

        objda.ExecuteQuery(sql)
        sql = "Insert into WorkFlowHistory (kWorkflow,KWorkspace,kUsers,kAction,cComments,iDate,iTime) values (" & CInt(ViewState("intWFID")) & "," & 1 & "," & ViewState("intUserID") & ",12" & ",'" & Replace(Trim(txtcomm.Text), "'", "''") & "'," & General.GetNumDate & ",'" & General.GetNumTime & "')"

        objda.ExecuteQuery(sql)
        Me.lblmsg.Text = "Task Reverted"
        objda = Nothing
        Me.btnApprove.Enabled = False
        Me.btnrevert.Enabled = False
    End Sub

    Private Sub cmbNext_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNext.SelectedIndexChanged
        ' Sets SelectedValue back to its own value, so the selection does not change.
        Me.cmbNext.SelectedValue = Me.cmbNext.SelectedValue
    End Sub
End Class
