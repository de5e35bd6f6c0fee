Option Strict Off
Option Explicit On
Public Class toolbar
    Inherits System.Web.UI.UserControl

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents newfr As System.Web.UI.WebControls.ImageButton
    Protected WithEvents search As System.Web.UI.WebControls.ImageButton
    Protected WithEvents move As System.Web.UI.WebControls.ImageButton
    Protected WithEvents delete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents uploadfl As System.Web.UI.WebControls.ImageButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private intFileID, intFolderID As Integer

    Private Sub newfr_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles newfr.Click
        Response.Redirect("CreateFolder.aspx?folderid=" & intFolderID)
    End Sub

    Public WriteOnly Property FolderID() As Integer
        Set(ByVal Value As Integer)
            intFolderID = Value
        End Set
    End Property

    Public WriteOnly Property FileID() As Integer
        Set(ByVal Value As Integer)
            intFileID = Value
        End Set
    End Property

End Class
