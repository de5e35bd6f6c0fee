''' <summary>
''' Serves a page that adds a folder under the folder given by the folderid query string, inside the
''' workspace held in Session("WSID"). Page_Load reads that id into m_intFolderID. It disables the
''' create button when the folder-count limit is reached or when CheckFolderLevel reports the parent
''' is already three levels deep, and it shows the parent's location HTML-encoded. On click,
''' CreateFolder rejects a name already used in the workspace, inserts the row with m_intFolderID as
''' its parent, and redirects to the parent's file list. Database errors go to LogError rather than
''' to the page.
''' </summary>
Public Class CreateFolder
    Inherits System.Web.UI.Page
    Protected WithEvents txtname As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtdesc As System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents btnCreate As System.Web.UI.WebControls.Button
    Protected WithEvents lblmsg As System.Web.UI.WebControls.Label

    Protected WithEvents lblloc As System.Web.UI.WebControls.Label


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Parent id for the new folder. Page_Load sets it on every request, including postbacks,
    ''' before the click handler reads it.
    ''' </summary>
    Private m_intFolderID As Integer
    Public Sub CreateFolder(ByVal intkParent As Integer)
        Dim objda As New DataAccess
        Dim strquery, strResult As String
        Try
            ' Looks for an existing folder with the trimmed name in the current workspace; single
            ' quotes are doubled so they stay inside the SQL literal.
            strResult = objda.ExecuteScaler("Select cName from Folders where cName = '" & Replace(Trim(txtname.Value), "'", "''") & "' and kWorkspace = " & Session("WSID"))
            ' An empty or missing result means the name is free, so control falls through to the
            ' insert below.
            If strResult = "" Or strResult Is Nothing Then

            Else
                lblmsg.Text = "Folder with the same name already exists."
                Me.btnCreate.Enabled = False
                Exit Sub
            End If

        Catch objE As Exception
            LogError(objE)
            Exit Sub
        Finally

        End Try


        Try
            strquery = "Insert into Folders (cName,cDesc,kParent,kWorkspace) values('" & Replace(txtname.Value, "'", "''") & "','" & Replace(txtdesc.Value, "'", "''") & "'," & m_intFolderID & "," & Session("WSID") & ")"
            objda.ExecuteQuery(strquery)
            ' Passing False lets the response finish normally instead of ending the request at
            ' this call.
            Response.Redirect("listfiles.aspx?folderid=" + CStr(m_intFolderID), False)

        Catch objE As Exception
            LogError(objE)
        Finally
            objda = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Counts how deep the given folder sits by following kparent upward at most twice, starting at
    ''' 1 and adding 1 for each nonzero parent found, so the result is capped at 3. For example,
    ''' folder 9 with parent 5, where 5 has parent 2, gives 1, then 2, then 3. If an exception
    ''' occurs, the function returns the Integer default of 0.
    ''' </summary>
    Private Function CheckFolderLevel(ByVal intFolderID As Integer) As Integer

        Dim objda As New DataAccess
        Dim strquery As String
        Dim intParent As Integer
        Dim intPrevParent As Integer
        Dim intCount As Integer
        Try
            strquery = "SELECT kparent from folders where kparent <> 0 and Rid = " & intFolderID
            intPrevParent = objda.ExecuteScaler(strquery)
            intCount = 1

            If intPrevParent = 0 Then

            Else
                strquery = "SELECT kparent from folders where kparent <> 0 and Rid = " & intPrevParent
                intParent = objda.ExecuteScaler(strquery)
                intCount = intCount + 1
                If intParent = 0 Then

                Else
                    strquery = "SELECT kparent from folders where kparent <> 0 and Rid = " & intParent
                    intPrevParent = objda.ExecuteScaler(strquery)
                    intCount = intCount + 1
                End If
            End If
            Return intCount
        Catch objE As Exception
            LogError(objE)

        Finally
            objda = Nothing

        End Try


    End Function

    Private Sub btnCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreate.Click
        CreateFolder(0)
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The 25-folder cap applies only when vals() returns False, and the count covers folders
        ' in every workspace.
        If vals() = False Then
            If getTotalFolderCount() >= 25 Then
                lblmsg.Text = "<br>Free version of TorteTia supports only 25 Folders."
                Me.btnCreate.Enabled = False
            End If
        End If
        ' A missing folderid converts to 0.
        m_intFolderID = CInt(Request.QueryString("folderid"))
        If CheckFolderLevel(m_intFolderID) = 3 Then
            lblmsg.Text = "No more folder levels allowed."
            Me.btnCreate.Enabled = False
        Else
            ' The client-side reloadtv() script runs on click, before the postback, only while the
            ' button stays enabled.
            btnCreate.Attributes.Add("onclick", "reloadtv();")
        End If
        lblloc.Text = Server.HtmlEncode(GetFileLocation(m_intFolderID))
    End Sub
    Private Function getTotalFolderCount() As Integer
        Dim objda As New DataAccess
        Dim intFolderCount As Integer
        intFolderCount = CInt(objda.ExecuteScaler("select count(rid) from Folders"))
        Return intFolderCount
    End Function
End Class
