Option Strict On
Option Explicit On

Partial Public Class BlockedUsers

    '''<summary>
    '''tblusers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblusers As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''frmusers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmusers As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
