Public Class CreateWorkspace
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        Dim odw As New DataAccess
        Try
            If isDuplicate() = True Then
                lblmsg.Text = "A workspace already exist with same name"
                Exit Sub
            End If
            Dim sql As String = "Insert into WorkSpaces (cName,cDesc) values('" & Replace(txtname.Text, "'", "''") & "','" & Replace(txtDesc.Text, "'", "''") & "')"
            odw.ExecuteQuery(sql)
            odw = Nothing
            Response.Redirect("Listworkspace.aspx", False)
        Catch ex As Exception
            LogError(ex)
            lblmsg.Text = "Failed to create workspace"
        Finally
            odw = Nothing
        End Try

    End Sub

    Private Function isDuplicate() As Boolean
        Dim odw As DataAccess
        Try
            odw = New DataAccess
            Dim rid As Integer = CInt(odw.ExecuteScaler("select rid from Workspaces where cName = '" & Replace(Trim(Me.txtname.Text), "'", "''") & "'"))
            If rid > 0 Then
                Return (True)
            Else
                Return (False)
            End If
        Catch ex As Exception
            LogError(ex)
        Finally
            odw = Nothing
        End Try
    End Function
End Class
