Imports System.Web
Imports System.Web.Security
Imports System.Web.UI.WebControls

''' <summary>
''' Serves the login page: on first load it fills the workspace drop-down from the workspaces table,
''' and when EasyColl.General.vals is false it shows a registration panel whose link leads to
''' contact.htm. On submit, the trimmed name and password are matched against a Users row, and its
''' id and role are written into the shared fields m_intUser and m_intRole. AuthorizeUser then reads
''' those fields, so AuthenticateUser must fill them first. AuthorizeUser stores session values,
''' writes a UserLog row, issues a forms-authentication cookie and redirects. A rejected login shows
''' a message in lblinval instead.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents usrname As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents pass As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnsubmit As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents loginForm As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents cmbWS As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblinval As System.Web.UI.WebControls.Label
    Protected WithEvents lbl As System.Web.UI.WebControls.Label
    Protected WithEvents lblfoot As System.Web.UI.WebControls.Label
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblreg As System.Web.UI.WebControls.Label
    Protected WithEvents lnkbuy As System.Web.UI.WebControls.LinkButton
    Protected WithEvents frm1 As System.Web.UI.HtmlControls.HtmlForm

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
        Dim d As OleDb.OleDbDataReader
        ' This check runs on every request, postbacks included, so the panel stays visible while
        ' vals is false.
        If Not EasyColl.General.vals Then
            lblreg.Visible = True : lnkbuy.Visible = True : Panel1.Visible = True
        End If
        ' Items are added only on the first request, so a postback does not add a second copy of
        ' the list before the submit handler reads the selection.
        If Not IsPostBack Then
            Dim objdata As New DataAccess
            Try
                d = objdata.GetDataReader("Select rid,cname from workspaces")
                While d.Read()
                    ' Each item shows cname but carries rid as its value; that rid is what the
                    ' user's workspace list is compared against and what LogUser stores.
                    cmbWS.Items.Add(New ListItem(d("cname"), d("rid")))
                End While
            Catch ex As Exception
                ' A read failure is only logged, and the page still renders with whatever items
                ' were added before it.
                LogError(ex)
            Finally
                If Not d Is Nothing Then d.Close()
                objdata = Nothing
            End Try
        End If
    End Sub

    Private Sub btnsubmit_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsubmit.ServerClick
        If Not AuthenticateUser(Trim(usrname.Value), Trim(pass.Value)) Then
            lblinval.Text = "Invalid Credentials!"
        End If
    End Sub

    Private m_intUser, m_intRole As Integer

    Private Function AuthenticateUser(ByVal strUsername As String, ByVal strPassword As String) As Boolean
        Dim objdata As New DataAccess
        Dim d As OleDb.OleDbDataReader
        Dim pass, workspaces, perm As String
        Dim Status As Integer
        Dim sql As String
        ' Single quotes in both inputs are doubled, so o'neil becomes o''neil inside the literal;
        ' a row comes back only when name and password both match.
        sql = "select top 1 rid,cemail,kroles,cpwd,cworkspaces,kstatus,cpermissions from Users where cemail = '" & Replace(strUsername, "'", "''") & "' and cpwd = '" & Replace(strPassword, "'", "''") & "'"
        d = objdata.GetDataReader(sql)
        Dim email As String

        Try
            ' With top 1 the loop runs at most once; if nothing matched, email stays Nothing,
            ' which VB treats as equal to "" in the check below.
            While d.Read
                email = d("cemail")
                pass = d("cpwd")
                perm = CFN(d("cpermissions"), 0)
                workspaces = d("cworkspaces")
                Status = d("kstatus")
                m_intUser = d("rid")
                m_intRole = d("kRoles")
            End While
        Finally
            d.Close()
        End Try

        ' Status 1 or 9 refuses the login even when the credentials match.
        If email = "" Or Status = 1 Or Status = 9 Then
            Return False
        End If
        ' The admin account is let in whatever workspace is selected.
        If email = "admin" Then
            AuthorizeUser(email, perm, True)
            Exit Function
        End If
        ' cworkspaces holds ids split by semicolons: for "3;7;12" with 7 selected, the second
        ' element matches. The comparison is an exact string match, so " 7" would not match.
        Dim WorkspacesArray As Array = workspaces.Split(";")
        Dim y As Integer
        For y = 0 To UBound(WorkspacesArray)
            If WorkspacesArray(y) = cmbWS.SelectedValue Then
                AuthorizeUser(email, perm, True)
                Exit For
            End If
        Next
        ' Each successful path ends in Response.Redirect, which ends the request, so in practice
        ' this line is reached only when no workspace matched.
        Return False

    End Function

    Private Sub LogUser(ByVal intUser As Integer, ByVal intWS As Integer)
        Dim objdata As DataAccess
        Try
            objdata = New DataAccess
            ' The time from GetNumTime is quoted as text, while the date, user and workspace are
            ' inserted as numbers.
            objdata.ExecuteQuery("Insert into UserLog(kuser,idate,itime,kworkspace) values(" & intUser & "," & GetNumDate() & ",'" & GetNumTime() & "'," & intWS & ")")
        Catch ex As Exception
            LogError(ex)
        Finally
            objdata = Nothing
        End Try
    End Sub

    Private Sub AuthorizeUser(ByVal username As String, ByVal userdata As String, ByVal IsRoleBased As Boolean)
        ' The session and the login record are made only once the user is let in.
        Session.Add("UserID", m_intUser)
        Session.Add("RoleID", m_intRole)
        Session.Add("WSID", cmbWS.SelectedValue)
        Session.Add("cPerm", userdata)
        LogUser(m_intUser, CInt(cmbWS.SelectedValue))
        If IsRoleBased Then
            ' Create a new ticket used for authentication
            Dim objTicket As New FormsAuthenticationTicket(1, username, Date.Now, Date.Now.AddHours(2), False, userdata)

            ' Encrypt the ticket
            Dim strEncryptedTicket As String = FormsAuthentication.Encrypt(objTicket)
            ' Send the cookie to the client
            Response.Cookies.Add(New HttpCookie(FormsAuthentication.FormsCookieName, strEncryptedTicket))
            ' Admin is sent to the user list; everyone else goes to the page
            ' FormsAuthentication.GetRedirectUrl returns.
            If username = "admin" Then
                Response.Redirect("administrator\userlist.aspx")
            Else
                Response.Redirect(FormsAuthentication.GetRedirectUrl(username, False))
            End If

        Else
            ' Both callers pass True, so this branch is never taken from this page.
            FormsAuthentication.RedirectFromLoginPage(usrname.Value, False)
        End If
    End Sub

    Private Sub lnkbuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkbuy.Click
        Response.Redirect("contact.htm")
    End Sub
End Class
