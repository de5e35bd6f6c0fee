Public Class frmcode
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    Protected WithEvents btnsubmit As System.Web.UI.WebControls.Button
    Protected WithEvents frmpass As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtserial As System.Web.UI.WebControls.TextBox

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
        Dim dadb As DataAccess
        Try
            dadb = New DataAccess
            dadb.ExecuteQuery("Delete from Licence")
            dadb.ExecuteQuery("Insert into Licence values('" & Replace(Trim(txtserial.Text), "'", "''") & "')")
            lblmsg.Text = "Saved, you will not see ""Unregistered Version"" message on Login screen if you have entered valid Serial Key"
        Catch ex As Exception
        Finally
            dadb = Nothing
        End Try
    End Sub

    Private Sub lnkbuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbuy.Click
        On Error Resume Next
        Dim hklm As Microsoft.Win32.RegistryKey
        hklm = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Digital River\SoftwarePassport\Albetor Solutions\tortetia\1.0", False)
        Dim strBuyURL As String = CStr(hklm.GetValue("BuyURL", "-"))
        If strBuyURL Is Nothing Or strBuyURL = "-" Then
            hklm = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Digital River\SoftwarePassport\Albetor Solutions\TorteTia\1.0", False)
            strBuyURL = CStr(hklm.GetValue("BuyURL", "-"))
            If strBuyURL Is Nothing Or strBuyURL = "-" Then
                strBuyURL = "http://www.vendor.example/order.htm"
            End If
        End If
        Response.Redirect(strBuyURL)
    End Sub


    Protected WithEvents lnkbuy As System.Web.UI.WebControls.LinkButton
End Class
