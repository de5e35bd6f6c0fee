Imports OleDb
Imports System.Web.UI.WebControls

Public Class CreateWorkPath
    Inherits System.Web.UI.Page
    Protected WithEvents cmbPriority As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents chkflow As System.Web.UI.WebControls.CheckBox

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lstAllUsers As System.Web.UI.WebControls.ListBox
    Protected WithEvents lstSelUsers As System.Web.UI.WebControls.ListBox
    Protected WithEvents btnAdd As System.Web.UI.WebControls.Button
    Protected WithEvents btnRem As System.Web.UI.WebControls.Button
    Protected WithEvents btnSave As System.Web.UI.WebControls.Button
    Protected WithEvents txtDesc As System.Web.UI.WebControls.TextBox

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private m_intFileID As Integer
    Private m_intVer As Integer
    Private m_intWorkspace As Integer
    Private m_intUserID As Integer
    ''' <summary>
    ''' Every data method here replaces this field with a new DataAccess and sets it to Nothing in
    ''' Finally, so code must not use it after calling another such method, for example after
    ''' SaveWorkPathHistory inside SaveWorkPath.
    ''' </summary>
    Private objda As DataAccess

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Ids are re-read from the query string and session on every request. The lists are filled
        ' only on first load because view state keeps their items across postbacks.
        m_intFileID = CInt(Request.QueryString("FileID"))
        m_intVer = CInt(Request.QueryString("Ver"))
        m_intWorkspace = CInt(Session("WSID"))
        m_intUserID = CInt(Session("UserID"))
        If Not IsPostBack Then
            Me.fillDatePicker()
            FillAllUsers()
        End If
    End Sub

    ''' <summary>
    ''' Days and months below 10 are padded to two digits so that year, month and day concatenate
    ''' into one yyyymmdd number. Years run from 2005 to fifteen years past the current year, and
    ''' each list preselects today's value.
    ''' </summary>
    Private Sub fillDatePicker()
        Dim i As Integer
        For i = 1 To 31
            If Len(i.ToString) < 2 Then
                cmbDay.Items.Add(New ListItem("0" & i, "0" & i))
            Else
                cmbDay.Items.Add(New ListItem(i, i))
            End If
        Next
        For i = 1 To 12
            If Len(i.ToString) < 2 Then
                cmbMonth.Items.Add(New ListItem("0" & i, "0" & i))
            Else
                cmbMonth.Items.Add(New ListItem(i, i))
            End If
        Next
        For i = 2005 To Now.Year + 15
            cmbYear.Items.Add(New ListItem(i, i))
        Next
        Dim j As Integer
        For j = 0 To cmbDay.Items.Count - 1
            If Now.Day = CDbl(cmbDay.Items(j).Value) Then
                cmbDay.Items(j).Selected = True
            End If
        Next
        For j = 0 To cmbMonth.Items.Count - 1
            If Now.Month = CDbl(cmbMonth.Items(j).Value) Then
                cmbMonth.Items(j).Selected = True
            End If
        Next
        For j = 0 To cmbYear.Items.Count - 1
            If Now.Year = CDbl(cmbYear.Items(j).Value) Then
                cmbYear.Items(j).Selected = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Joins the three selected texts and converts the result to an integer, so a later date
    ''' compares as a larger number.
    ''' </summary>
    Private Function GetDatePickerVal() As Integer
        Return CInt(cmbYear.SelectedValue & cmbMonth.SelectedValue & cmbDay.SelectedValue)
    End Function

    Private Sub FillAllUsers()
        Dim objRdr As OleDbDataReader
        Dim strquery As String
        ' Workspace membership is a semicolon-separated list in cworkspaces. Wrapping it in
        ' semicolons lets the LIKE pattern match only a whole id, so workspace 3 matches ';3;12;'
        ' but not ';13;'. The admin account is left out.
        strquery = "select rid,cfirstname,clastname from users where ';' & cworkspaces & ';' like '%;" & m_intWorkspace & ";%' and not cemail = 'admin'"
        objda = New DataAccess
        Try
            objRdr = objda.GetDataReader(strquery)
            lstAllUsers.Items.Clear()
            While objRdr.Read
                ' Each entry shows the first and last name and carries the user's rid as its
                ' value.
                lstAllUsers.Items.Add(New ListItem(objRdr.Item("cfirstname") & " " & objRdr.Item("clastname"), CStr(objRdr.Item("rid"))))
            End While
        Catch objE As Exception
            LogError(objE)
        Finally
            If Not objRdr Is Nothing Then objRdr.Close()
            objda = Nothing
        End Try
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' Only the single selected value is passed. With nothing selected, the empty string fails
        ' in ToIdList and the error is logged without adding anything.
        FillSelectedUsers(lstAllUsers.SelectedValue)
    End Sub

    Private Sub FillSelectedUsers(ByVal strSelected As String)
        Dim objRdr As OleDbDataReader
        Dim strquery As String
        objda = New DataAccess
        Try
            strquery = "select rid,cfirstname,clastname from users where rid in (" & ToIdList(strSelected) & ")"
            objRdr = objda.GetDataReader(strquery)
            While objRdr.Read
                lstSelUsers.Items.Add(New ListItem(objRdr.Item("cfirstname") & " " & objRdr.Item("clastname"), CStr(objRdr.Item("rid"))))
            End While
        Catch objE As Exception
            LogError(objE)
        Finally
            If Not objRdr Is Nothing Then objRdr.Close()
            objda = Nothing
        End Try
    End Sub

    Private Sub SaveWorkPath(ByVal strSelected As String)
        objda = New DataAccess
        Dim strquery As String
        Dim intViewOnly As Integer = 0
        Dim strAction As String
        ' The checkbox chooses the stored ctype: 'wf' when checked, 'wt' otherwise.
        If chkflow.Checked Then
            strAction = "wf"
        Else
            strAction = "wt"
        End If

        ' A Ver of 0, which includes a missing one, falls back to the file's highest version in
        ' FileHistory.
        If m_intVer = 0 Then
            m_intVer = objda.ExecuteScaler("select max(iVer) from FileHistory where kfiles=" & m_intFileID)
        End If

        Try
            strSelected = ToIdList(strSelected)
            ' The first id becomes kNextAssignee. The whole list is stored in cUsers with status
            ' InProcess, view-only off, and the picker's number as iDueDate.
            Dim arrUsers As Array = strSelected.Split(",")
            strquery = "Insert into WorkFlow (kfile,iVer,cDesc,kstatus,cUsers,kNextAssignee,bViewOnly,iDueDate,cPriority,ctype) values (" & m_intFileID & "," & m_intVer & ",'" & Replace(txtDesc.Text, "'", "''") & "'," & WorkFlowStatus.InProcess & ",'" & strSelected & "'," & arrUsers(0) & "," & intViewOnly & "," & GetDatePickerVal() & ",'" & Replace(cmbPriority.SelectedValue, "'", "''") & "','" & strAction & "' )"
            objda.ExecuteQuery(strquery)
            ' The new row is found as the highest rid for this file and user list, and its id keys
            ' the first history entry.
            Dim intkWorkFlow As Integer = objda.ExecuteScaler("Select max(rid) from WorkFlow where kFile = ? and cUsers = ?", m_intFileID, strSelected)
            SaveWorkPathHistory(intkWorkFlow)
        Catch objE As Exception
            ' Errors are rethrown so btnSave_Click logs them and skips both the success message
            ' and the email.
            Throw
        Finally
            objda = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Converts each comma-separated part to an integer and back, so ' 7,12' becomes '7,12'. Any
    ''' part that is empty or not numeric throws instead of reaching the SQL.
    ''' </summary>
    Private Function ToIdList(ByVal strIds As String) As String
        Dim arrIds() As String = strIds.Split(","c)
        Dim i As Integer
        For i = 0 To arrIds.Length - 1
            arrIds(i) = CStr(CInt(arrIds(i)))
        Next
        Return String.Join(",", arrIds)
    End Function

    Private Sub SaveWorkPathHistory(ByVal intkWorkFlow As Integer)
        objda = New DataAccess
        Dim strquery As String
        Try
            ' Records the creating user against the new workflow with action code 10, empty
            ' comments, and the current numeric date and time.
            strquery = "Insert into WorkFlowHistory (kWorkflow,KWorkspace,kUsers,kAction,cComments,iDate,iTime) values (" & intkWorkFlow & "," & m_intWorkspace & "," & m_intUserID & ",10,''," & GetNumDate() & ",'" & GetNumTime() & "')"
            objda.ExecuteQuery(strquery)
        Catch objE As Exception
            ' Failures here are only logged, so the caller still reports success.
            LogError(objE)
        Finally
            objda = Nothing
        End Try
    End Sub

    Private Sub btnRem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRem.Click
        ' Removes the highlighted entry, and the change carries over to later postbacks through
        ' view state.
        lstSelUsers.Items.Remove(lstSelUsers.SelectedItem)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim i As Integer
        Dim strUsers As String
        For i = 0 To lstSelUsers.Items.Count - 1
            ' Builds the id list with a trailing comma; for example, ids 4 and 9 give '4,9,'.
            strUsers = strUsers & lstSelUsers.Items(i).Value & ","
        Next
        If strUsers = "" Then
            lblmsg.Text = "Atleast one item must be selected"
            Exit Sub
        End If
        ' Drops the trailing comma, turning '4,9,' into '4,9'.
        strUsers = strUsers.Remove(strUsers.LastIndexOfAny(","), 1)
        Try
            ' The email is sent only after the save completes without an exception. An email
            ' failure is logged after the success message has already been set.
            SaveWorkPath(strUsers)
            lblmsg.Text = "Task Created Successfully"
            CreateWorkpathEmail(strUsers)
        Catch objE As Exception
            LogError(objE)
        End Try

    End Sub
End Class
