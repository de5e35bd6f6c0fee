Imports System.Web.UI.WebControls
Imports System.Web.UI

Public Class PostComments
    Inherits System.Web.UI.Page
    'This call is required by the Web Form Designer.
    Dim m_intFileID As Integer
    Dim m_intUserID As Integer
    Dim m_intVersionID As Integer


    Protected WithEvents btnsubmit As System.Web.UI.WebControls.Button
    Protected WithEvents frmCom As System.Web.UI.HtmlControls.HtmlForm

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected WithEvents lblfilename As System.Web.UI.WebControls.Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Request.QueryString("FileID") <> Nothing Then
            ViewState.Add("FileID", Request.QueryString("FileID"))
            ViewState.Add("Version", Request.QueryString("Ver"))

            btnsubmit.Attributes.Add("OnClick", "return submitForm();")
            lblfilename.Text = Server.HtmlEncode(General.GetFileName(Request.QueryString("FileID")))
        End If

    End Sub

    Private Sub PostComment(ByVal intFileID As Integer, ByVal intUserID As Integer, ByVal intVerID As Integer, ByVal strMsg As String)

        Dim da As New DataAccess()
        Dim Sql As String
        Dim intVer As Integer

        If intVerID = 0 Then
            intVer = da.ExecuteScaler("select max(iVer) from FileHistory where kfiles=" & intFileID)
        Else
            intVer = intVerID
        End If

        Sql = "Insert into Comments (cMessage,kFile,iVer,kUsers,iDate,iTime) values('" & Replace(strMsg, "'", "''") & "'," & intFileID & "," & intVer & "," & intUserID & "," & General.GetNumDate & ",'" & General.GetNumTime & "')"
        da.ExecuteQuery(Sql)

        da = Nothing

    End Sub

    Private Sub btnsubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsubmit.Click
        PostComment(ViewState("FileID"), Session("UserID"), ViewState("Version"), Request.Form("txtmsg"))
        Response.Redirect("ListComments.aspx?FileID=" & ViewState("FileID") & "&Ver=" & ViewState("Version"))
    End Sub

End Class
