Public Class ForgetPass
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtemailid As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnsubmit As System.Web.UI.WebControls.Button
    Protected WithEvents frmpass As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label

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
    End Sub

    Private Sub btnsubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsubmit.Click
        Dim Strpwd As String
        Dim strSQL As String
        Dim objda As New DataAccess
        strSQL = "select cpwd from users where cemail = '" & Replace(txtemailid.Text, "'", "''") & "'"
        Strpwd = objda.ExecuteScaler(strSQL)
        If Strpwd = "" Or Strpwd Is Nothing Then
            lblmsg.Text = "No matching email address found, please try again!"
        Else
            ForgetPasswordEmail(txtemailid.Text, Strpwd)
            lblmsg.Text = "Password is sent to your email account successfully"
        End If
    End Sub

End Class
