Public Class Register
    Inherits System.Web.UI.Page

    Private objda As DataAccess

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents frmlogin As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents selworkspace As System.Web.UI.HtmlControls.HtmlSelect
    Protected WithEvents txtfname As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtlname As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtemail As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtpwd As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtrepwd As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnsubmit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents valRegister As System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents rfvFname As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents rfvLname As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents rfvemal As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents rfvselws As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents rfvpwd As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents rfvrepwd As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents valpwdcompare As System.Web.UI.WebControls.CompareValidator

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
        'Put user code to initialize the page here
        If Not IsPostBack Then
            fillCombo()
        End If
    End Sub

    Private Sub fillCombo()
        Dim objdr As OleDb.OleDbDataReader
        objda = New DataAccess
        objdr = objda.GetDataReader("select rid,cname  from workspaces")
        While objdr.Read
            selworkspace.Items.Add(New ListItem(objdr.Item("cname"), objdr.Item("rid")))
        End While
        objdr.Close()
    End Sub

    Private Sub SaveDetails(ByVal strValues As String)
        Dim Str As String
        Dim ErrEx As OleDb.OleDbException
        Try
            objda = New DataAccess
            Str = "Insert into users(cemail,cpwd,cfirstname,clastname,cWorkspaces,kstatus,kroles) values (" & strValues & ",1,2)"
            objda.ExecuteQuery(Str)
            lblmsg.Text = "Account Created Successfully,<br>Please try login when you receive activation email from system administrator."
        Catch ErrEx
            Response.Write(ErrEx.Message)
        Finally
            objda = Nothing
        End Try
    End Sub

    Private Sub btnsubmit_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsubmit.ServerClick
        Dim intCount As Integer
        Dim strValues As String
        Dim strEmail As String
        Dim strWorkspaces As String
        For intCount = 0 To selworkspace.Items.Count - 1
            If selworkspace.Items(intCount).Selected = True Then
                strWorkspaces = strWorkspaces & selworkspace.Items(intCount).Value & ";"
            End If
        Next
        strValues = "'" & Replace(txtemail.Value, "'", "''") & "','" & Replace(txtpwd.Value, "'", "''") & "','" & Replace(txtfname.Value, "'", "''") & "','" & Replace(txtlname.Value, "'", "''") & "','" & Replace(strWorkspaces, "'", "''") & "'"
        objda = New DataAccess
        strEmail = objda.ExecuteScaler("select cemail from Users where cemail ='" & Replace(txtemail.Value, "'", "''") & "'")
        If strEmail Is Nothing Then
            SaveDetails(strValues)
        Else
            lblmsg.Text = "A User with same Email ID already exists."
        End If
    End Sub

End Class
