Imports System.Web
Imports System.Web.SessionState

Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Runs on every request, so the roles come from the ticket's UserData alone. "Admin;Editor"
    ''' gives two roles. The cast to FormsIdentity throws if the identity is of another type.
    ''' </summary>
    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)
        ' should really check that we get a Forms based identity here.
        If Not (HttpContext.Current.User Is Nothing) Then
            If HttpContext.Current.User.Identity.IsAuthenticated Then
                Dim id As System.Web.Security.FormsIdentity = CType(HttpContext.Current.User.Identity, System.Web.Security.FormsIdentity)
                Dim ticket As System.Web.Security.FormsAuthenticationTicket = id.Ticket
                ' build a GenericPrincipal with the returned values and join to the current request.
                Dim principal As New System.Security.Principal.GenericPrincipal(CType(HttpContext.Current.User, System.Security.Principal.GenericPrincipal).Identity, ticket.UserData.Split(";"c))
                ' Replacing the principal here means later role checks in this request see the
                ' ticket roles.
                HttpContext.Current.User = principal
            End If
        End If
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

End Class
