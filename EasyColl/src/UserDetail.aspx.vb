''' <summary>
''' Shows and edits one user row picked by the RID query-string value. That value is read again on
''' every request into m_intID, so each button handler acts on the same row. On the first request
''' LoadData fills the name and email boxes and ticks permission checkboxes through LoadPermissions.
''' It also shows or hides the action buttons by the row's kstatus and fills the workspace list,
''' selecting the entries named in the semicolon-separated cWorkspaces field. The buttons save
''' edits, delete the row or set kstatus to 9 or 2, then redirect to a list page. The authenticate
''' button first runs the save handler, then sets the status and emails the stored password.
''' </summary>
Public Class UserDetail
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set in Page_Load, which ASP.NET raises before postback click events, so every handler sees
    ''' it; an absent RID converts to 0.
    ''' </summary>
    Dim m_intID As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtfname As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtlname As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtemail As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents selworkspace As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents tblper As System.Web.UI.WebControls.Table
    Protected WithEvents btnaut As System.Web.UI.WebControls.Button
    Protected WithEvents btnreject As System.Web.UI.WebControls.Button
    Protected WithEvents btnsave As System.Web.UI.WebControls.Button
    Protected WithEvents chkuf As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkmf As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkcw As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkcf As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkdfl As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents chkdf As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents btnblock As System.Web.UI.WebControls.Button
    Protected WithEvents btnUnblock As System.Web.UI.WebControls.Button
    Protected WithEvents frmuserprofile As System.Web.UI.HtmlControls.HtmlForm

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
    ''' Data loads only on the first request, so posted-back edits in the controls are not
    ''' overwritten before btnsave_Click reads them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        m_intID = CInt(Request.QueryString("RID"))
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            LoadData(m_intID)

        End If
    End Sub
    Private Sub LoadData(ByVal intID As Integer)
        Dim dtr As OleDb.OleDbDataReader
        Dim dtr2 As OleDb.OleDbDataReader
        Dim strworkspace As String
        ' With top 1 the loop runs at most once. If no row matches, strworkspace stays Nothing,
        ' the Split below throws and the Catch logs it, leaving the workspace list filled but
        ' nothing selected.
        Dim strSQL As String = "SELECT top 1 Users.cemail, Users.cfirstname, Users.clastname, Users.cWorkspaces,kstatus, Users.cPermissions FROM Users where Users.RID = " & intID
        Dim d As New DataAccess
        Try
            dtr = d.GetDataReader(strSQL)
            While dtr.Read
                txtfname.Value = dtr.Item("cfirstname")
                txtlname.Value = dtr.Item("clastname")
                txtemail.Value = dtr.Item("cemail")
                strworkspace = dtr.Item("cWorkspaces")
                ' When CFN gives an empty string, LoadPermissions is skipped and the checkboxes
                ' keep their markup state.
                If CFN(dtr.Item("cPermissions")) <> "" Then LoadPermissions(dtr.Item("cPermissions"))
                ' Any status other than 2, 9 or 1 leaves every button visible. Status 2 keeps
                ' block and unblock, 9 keeps only unblock besides save, and 1 keeps authenticate
                ' and reject.
                Select Case CFN(dtr.Item("kstatus"), 0)
                    Case 2
                        'this means this is a User account which is already authenticated
                        btnaut.Visible = False
                        btnreject.Visible = False
                    Case 9
                        'this means this is a blocked user account
                        btnaut.Visible = False
                        btnblock.Visible = False
                        btnreject.Visible = False
                    Case 1
                        btnblock.Visible = False
                        btnUnblock.Visible = False
                End Select

            End While
            strSQL = "SELECT rid, cname from workspaces"
            dtr2 = d.GetDataReader(strSQL)

            While dtr2.Read
                ' Item text is cname and item value is rid, and the value is what the selection
                ' loop and btnsave_Click compare and store.
                Me.selworkspace.Items.Add(New System.Web.UI.WebControls.ListItem(dtr2("cname"), dtr2("rid")))
            End While
            'selecting in the select box...
            Dim words As Array
            words = (strworkspace.Split(";"))
            ' Each item is compared with every token as text, so a cWorkspaces of "3;7" selects
            ' the items whose rid is 3 and 7.
            For i = 0 To Me.selworkspace.Items.Count - 1
                For j = 0 To UBound(words)
                    If Me.selworkspace.Items(i).Value = words(j) Then
                        Me.selworkspace.Items(i).Selected = True
                    End If
                Next
            Next


        Catch ex As Exception
            ' Errors are logged and swallowed, so the page still renders with whatever was filled
            ' before the failure.
            General.LogError(ex)
        Finally
            d = Nothing
            ' If GetDataReader threw, the reader is still Nothing and is skipped here.
            If Not dtr Is Nothing Then dtr.Close()
            If Not dtr2 Is Nothing Then dtr2.Close()
        End Try
    End Sub
    ''' <summary>
    ''' All six boxes are cleared first, then each token equal to a UserPerm value ticks its box;
    ''' unknown tokens are ignored and duplicates do nothing.
    ''' </summary>
    Private Sub LoadPermissions(ByVal strPer As String)
        Dim strPers As Array
        strPers = strPer.Split(";")
        chkcf.Checked = False
        chkcw.Checked = False
        chkdf.Checked = False
        chkdfl.Checked = False
        chkmf.Checked = False
        chkuf.Checked = False
        For k = 0 To UBound(strPers)
            If strPers(k) = UserPerm.CreateFolder Then
                chkcf.Checked = True
            ElseIf strPers(k) = UserPerm.EmailFile Then
                chkmf.Checked = True
            ElseIf strPers(k) = UserPerm.DeleteFolder Then
                chkdf.Checked = True
            ElseIf strPers(k) = UserPerm.UploadFile Then
                chkuf.Checked = True
            ElseIf strPers(k) = UserPerm.DeleteFile Then
                chkdfl.Checked = True
            ElseIf strPers(k) = UserPerm.CreateWorkflow Then
                chkcw.Checked = True
            End If
        Next
    End Sub


    ''' <summary>
    ''' btnsave_Click stores each ticked box's Value attribute, so a saved permission reloads only
    ''' if that value matches the UserPerm comparison in LoadPermissions.
    ''' </summary>
    Private Sub btnsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsave.Click
        Dim strfname, strlname, stremail, strworkspace, strper, strsql As String
        strfname = Trim(txtfname.Value)
        strlname = Trim(txtlname.Value)
        stremail = Trim(txtemail.Value)
        For i = 0 To Me.selworkspace.Items.Count - 1
            If Me.selworkspace.Items(i).Selected = True Then
                ' Selecting items 3 and 7 builds "3;7;", and the trailing semicolon is removed
                ' below to give "3;7".
                strworkspace = strworkspace & Me.selworkspace.Items(i).Value & ";"
            End If
        Next
        Try
            ' With nothing selected, strworkspace is Nothing and Remove throws. The empty Catch
            ' absorbs it, and the concatenation below writes empty text.
            strworkspace = strworkspace.Remove(strworkspace.LastIndexOfAny(CType(";", Char())), 1)
        Catch
        End Try
        If chkcf.Checked = True Then
            strper = strper & chkcf.Value & ";"
        End If
        If chkcw.Checked = True Then
            strper = strper & chkcw.Value & ";"
        End If
        If chkdf.Checked = True Then
            strper = strper & chkdf.Value & ";"
        End If
        If chkdfl.Checked = True Then
            strper = strper & chkdfl.Value & ";"
        End If
        If chkmf.Checked = True Then
            strper = strper & chkmf.Value & ";"
        End If
        If chkuf.Checked = True Then
            strper = strper & chkuf.Value & ";"
        End If
        ' The <> "" test is False for Nothing, so an empty permission list skips Remove instead of
        ' throwing.
        If strper <> "" Then strper = strper.Remove(strper.LastIndexOfAny(CType(";", Char())), 1)
        ' Single quotes are doubled inside each text literal, so a surname O'Neil is written as
        ' 'O''Neil'.
        strsql = "UPDATE Users SET Users.cfirstname = '" & Replace(strfname, "'", "''") & "', Users.clastname = '" & Replace(strlname, "'", "''") & "', Users.cemail = '" & Replace(stremail, "'", "''") & "', Users.cWorkspaces = '" & Replace(strworkspace, "'", "''") & "', Users.cPermissions = '" & Replace(strper, "'", "''") & "' where rid = " & m_intID
        Dim d = New DataAccess
        ' There is no error handling here, so a failing update goes back to the caller;
        ' btnaut_Click catches it.
        d.ExecuteQuery(strsql)
        d = Nothing
    End Sub

    Private Sub btnreject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnreject.Click
        ' Rejecting removes the row entirely instead of changing its status.
        Dim strsql As String = "Delete from Users where rid = " & m_intID
        Dim d As New DataAccess
        d.ExecuteQuery(strsql)
        d = Nothing
        Response.Redirect("UserList.aspx")

    End Sub
    Private Sub btnblock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnblock.Click
        ' Status 9 is the value LoadData treats as blocked, hiding authenticate, block and reject
        ' on the next visit.
        Dim strsql As String = "Update users set kstatus =9 where RID = " & m_intID
        Dim d As New DataAccess
        d.ExecuteQuery(strsql)
        d = Nothing
        Response.Redirect("Authenticated.aspx")

    End Sub

    Private Sub btnaut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnaut.Click

        Dim d As New DataAccess
        Try

            'Update record with rid
            btnsave_Click(sender, e)
            'Set status to active
            Dim strsql As String = "Update users set kstatus =2 where RID = " & m_intID
            d.ExecuteQuery(strsql)
            'get password and email
            Dim strPassword As String
            strPassword = d.ExecuteScaler("select cpwd from users where rid = " & m_intID)
            ' txtemail.Value is the address just saved by btnsave_Click.
            Emails.AccountActiveEmail(txtemail.Value, strPassword)
            'send email
            'return to list
            Response.Redirect("UserList.aspx")
        Catch ex As Exception

        Finally
            d = Nothing
        End Try
    End Sub

    Private Sub btnUnblock_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUnblock.Click
        ' Unblocking restores status 2, the value LoadData treats as an authenticated account.
        Dim strsql As String = "Update users set kstatus =2 where RID = " & m_intID
        Dim d As New DataAccess
        d.ExecuteQuery(strsql)
        d = Nothing
        Response.Redirect("BlockedUsers.aspx")
    End Sub
End Class
