Imports System.Web

Public Class Top2
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lbltrack As System.Web.UI.WebControls.Label
    Protected WithEvents lblws As System.Web.UI.WebControls.Label
    Protected WithEvents lbluser As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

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
        Dim oDa As New DataAccess
        Dim iApproved As Integer = oDa.ExecuteScaler("select top 1 kusers " & _
                        " from workflowhistory where kworkflow in (SELECT rid from WorkFlow " & _
                        "where kstatus = " & WorkFlowStatus.InProcess & ") order by rid asc")

        lbluser.Text = "<a target=""mainframe"" href=""UserProfile.aspx?userid=" & Session("UserID") & """>" _
        & Server.HtmlEncode(EasyColl.General.GetUserName(HttpContext.Current.Session("UserID"))) & "</a>"
        lblws.Text = Server.HtmlEncode(EasyColl.General.GetWorkspaceName(HttpContext.Current.Session("WSID")))
        oDa = Nothing
    End Sub

End Class
