Imports OleDb

Public Class EmailDoc
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label
    Protected WithEvents txtsub As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents lblfilename As System.Web.UI.WebControls.Label
    Protected WithEvents btnsubmit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtemailto As System.Web.UI.HtmlControls.HtmlInputText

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
        btnsubmit.Attributes.Add("OnClick", "return submitForm();")
        Me.ViewState.Add("fileid", Request.QueryString("FileID"))
        lblfilename.Text = Server.HtmlEncode(GetFileName(Request.QueryString("FileID")))
        If CDbl(Request.QueryString("Ver")) = 0 Then
            Me.ViewState.Add("ver", 1)
        Else
            Me.ViewState.Add("ver", Request.QueryString("Ver"))
        End If
    End Sub

    Private Sub btnsubmit_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsubmit.ServerClick
        Call FileForwardEmail(User.Identity.Name, Request.Form("txtemailto"), Request.Form("txtsub"), Request.Form("txtmsg"), ViewState("fileid"), ViewState("ver"), Session("WSID"))
        Dim objDataAccess As New DataAccess
        Try
            objDataAccess.ExecuteQuery("Insert into FileHistory (kFiles,iVer,kUsers,kAction,iDate,iTime) values(" & CInt(ViewState("fileid")) & "," & CInt(ViewState("ver")) & "," & Session("UserID") & "," & AppActions.EmailFile & "," & GetNumDate() & ",'" & GetNumTime() & "')")
        Catch ex As Exception
            LogError(ex)
        Finally
            objDataAccess = Nothing
        End Try
        lblmsg.Text = "Email sent successfully"
        btnsubmit.Disabled = True
    End Sub
End Class
