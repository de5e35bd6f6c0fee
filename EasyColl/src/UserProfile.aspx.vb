''' <summary>
''' Lets a user edit their first and last name and optionally their password. Page_Load loads the
''' user row on every request: the "admin" id is looked up by email and any other id by numeric rid.
''' It keeps the rid in ViewState and the stored password in m_strPwd, so btnsave_Click, which runs
''' after Load, can check the old password and target the row. The form fields are filled only on
''' the first load, so posted edits survive. chkpwd_ServerChange turns the three password boxes on
''' or off.
''' </summary>
Public Class UserProfile
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtfname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtlname As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtemail As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtoldpwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtnewpwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtconfpwd As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnsave As System.Web.UI.WebControls.Button
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents chkpwd As System.Web.UI.HtmlControls.HtmlInputCheckBox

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
    ''' Refilled on each Load, postbacks included, so it always holds the password read on the
    ''' current request.
    ''' </summary>
    Private m_strPwd As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim dtrGrp As OleDb.OleDbDataReader
        Dim strSQL As String 'to store the SQL string
        ' The literal "admin" is matched against cemail, not rid.
        If Request.QueryString("userid") = "admin" Then
            strSQL = "SELECT Users.RID, Users.cfirstname, Users.clastname, Users.cemail, Users.cpwd " & _
            "FROM Users where Users.cemail = 'admin'"
        Else
            ' Val reads a leading number, so "12abc" gives 12 and a non-numeric id gives 0.
            strSQL = "SELECT Users.RID, Users.cfirstname, Users.clastname, Users.cemail, Users.cpwd " & _
                    "FROM Users where rid = " & CInt(Val(Request.QueryString("userid")))
        End If

        Dim oDa As DataAccess = New DataAccess()
        Try
            dtrGrp = oDa.GetDataReader(strSQL) 'store the datareader

            ' If several rows come back, the last one's rid and password win; with no rows,
            ' ViewState keeps no rid.
            While dtrGrp.Read() 'loop through all returned lines
                Me.ViewState.Add("rid", dtrGrp("RID"))
                ' Skipped on postback so that the user's typed values are not overwritten before
                ' the save handler reads them.
                If Not IsPostBack Then
                    txtfname.Text = dtrGrp("cfirstname")
                    txtlname.Text = dtrGrp("clastname")
                    txtemail.Text = dtrGrp("cemail")
                End If
                m_strPwd = dtrGrp("cpwd")
            End While
        Catch ex As Exception
            EasyColl.General.LogError(ex)
        Finally
            ' dtrGrp stays Nothing when GetDataReader throws, hence the check before Close.
            If Not dtrGrp Is Nothing Then dtrGrp.Close()
            oDa = Nothing
        End Try
        ' Email is shown but can never be edited, and the update never writes it.
        txtemail.Enabled = False
    End Sub

    Private Sub btnsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsave.Click
        ' Check for the pwd first 
        If chkpwd.Checked = True Then
            If Trim(txtoldpwd.Text) = "" Or Trim(txtnewpwd.Text) = "" Or Trim(txtconfpwd.Text) = "" Then
                lblmsg.Text = "Password fields can not be left blank."
                Exit Sub
            End If
            ' The trimmed old password must equal the stored value exactly.
            If Not (Trim(txtoldpwd.Text) = m_strPwd) Then
                lblmsg.Text = "Your old password is incorrect."
                Exit Sub
            End If
            If Trim(txtnewpwd.Text) <> Trim(txtconfpwd.Text) Then
                lblmsg.Text = "Your new password does not match with confirm password."
                Exit Sub
            End If
            lblmsg.Text = ""
        End If

        If Trim(txtfname.Text) = "" Or Trim(txtlname.Text) = "" Then
            lblmsg.Text = "First Name or Last Name can not be left blank."
            Exit Sub
        End If

        Dim SQL As String

        ' Cleared before the update, so a failed update leaves the label empty and only logs the
        ' error.
        lblmsg.Text = ""

        ' cpwd is written only when the checkbox is checked; otherwise the stored password is left
        ' untouched.
        If chkpwd.Checked = True Then
            SQL = "Update users set cfirstname='" & Replace(Trim(txtfname.Text), "'", "''") _
                    & "',clastname='" & Replace(Trim(txtlname.Text), "'", "''") & "',cpwd = '" & Replace(Trim(txtnewpwd.Text), "'", "''") _
                    & "' where rid = " & Me.ViewState("rid")
        Else
            SQL = "Update users set cfirstname='" & Replace(Trim(txtfname.Text), "'", "''") _
                    & "',clastname='" & Replace(Trim(txtlname.Text), "'", "''") & "' where rid = " & Me.ViewState("rid")
        End If

        Dim oDa As DataAccess = New DataAccess()
        Try
            oDa.ExecuteQuery(SQL)
            lblmsg.Text = "Profile updated successfully"
        Catch ex As Exception
            EasyColl.General.LogError(ex)
        Finally
            oDa = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' ServerChange fires on a postback when the checkbox state differs from the one previously
    ''' rendered.
    ''' </summary>
    Private Sub chkpwd_ServerChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkpwd.ServerChange
        If chkpwd.Checked = True Then
            txtoldpwd.Enabled = True
            txtnewpwd.Enabled = True
            txtconfpwd.Enabled = True
        Else
            txtoldpwd.Enabled = False
            txtnewpwd.Enabled = False
            txtconfpwd.Enabled = False
        End If
    End Sub
End Class
