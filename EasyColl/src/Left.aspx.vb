Imports EasyColl.DataAccess
Imports squishyWARE.WebComponents
Imports System.IO
Imports System.Xml
Imports System.Web.UI


''' <summary>
''' Builds a three-level folder tree for the current workspace and, when a node is clicked or
''' checked, asks the browser to jump to that folder. On first load FillTree queries the top folders
''' of Session("WSID"), then each one's children and grandchildren, and writes them as nested MTN
''' elements under an MsdnToc root. It parses that text into an XmlDocument and binds it to the tree
''' through the title and key attributes. Both tree events emit a script block into the jsPc
''' placeholder that calls jumpToSource with the node key.
''' </summary>
Public Class Left
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents tvmec As squishyWARE.WebComponents.squishyTREE.TreeView
    Protected WithEvents WindowsLAF As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents jsPc As System.Web.UI.WebControls.PlaceHolder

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
        If Not IsPostBack Then FillTree()
    End Sub
    ''' <summary>
    ''' Depth is fixed at three, so folders below the grandchild level are never queried. Each
    ''' nested reader is closed before its parent element's closing tag is appended, which keeps the
    ''' text well formed.
    ''' </summary>
    Private Sub FillTree()
        Dim dr As OleDb.OleDbDataReader
        Dim dbAccess As New DataAccess
        Try
            dr = dbAccess.GetDataReader("SELECT folders.RID, folders.cName, folders.kParent FROM folders WHERE folders.kParent=0" & " and Folders.KWorkspace = " & Session("WSID"))
            Dim XmlString As String
            XmlString = "<MsdnToc>"
            While dr.Read
                ' HtmlEncode turns quotes and ampersands into entities, so a name like A&B becomes
                ' A&amp;B and cannot break the attribute or the XML parse. The element stays open
                ' until all its children are written.
                XmlString = XmlString & "<MTN title=""" & Server.HtmlEncode(dr.Item("cname")) & """ key=""" & dr.Item("rid") & """ > "

                Dim drr As OleDb.OleDbDataReader
                drr = dbAccess.GetDataReader("select rid,cName,kParent from folders where kparent =" & dr.Item("rid"))
                While drr.Read
                    XmlString = XmlString & "<MTN title=""" & Server.HtmlEncode(drr.Item("cname")) & """ key=""" & drr.Item("rid") & """ > "
                    Dim drr1 As OleDb.OleDbDataReader
                    drr1 = dbAccess.GetDataReader("select rid,cName,kParent from folders where kparent =" & drr.Item("rid"))
                    While drr1.Read
                        ' Grandchildren are written as open and close pairs with nothing between
                        ' them.
                        XmlString = XmlString & "<MTN title=""" & Server.HtmlEncode(drr1.Item("cname")) & """ key=""" & drr1.Item("rid") & """ ></MTN> "

                    End While
                    drr1.Close()
                    XmlString = XmlString & "</MTN>"
                End While
                drr.Close()
                XmlString = XmlString & "</MTN>"
            End While
            dr.Close()
            XmlString = XmlString & "</MsdnToc>"
            Dim strm As New System.IO.StringReader(XmlString)
            Dim xmlDoc1 As New XmlDocument
            ' With no resolver, loading the document does not fetch external entities or DTDs.
            xmlDoc1.XmlResolver = Nothing
            xmlDoc1.Load(strm)
            tvmec.XmlBind(xmlDoc1, "title", "key")
        Catch ex As Exception
            ' Any failure, including an XML parse error, is only logged, so the tree is left
            ' unbound.
            LogError(ex)
        Finally
            If Not dr Is Nothing Then dr.Close()
            dbAccess = Nothing
        End Try
    End Sub

    Private Sub tvmec_TreeNodeChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvmec.TreeNodeChecked
        Dim nodeArgs As squishyTREE.TreeViewNodeClickEventArgs
        nodeArgs = e
        ' The script runs when the returned page loads, so a client function named jumpToSource
        ' must be present in the page.
        jsPc.Controls.Add(New LiteralControl("<script>" & _
                                       "jumpToSource('" & nodeArgs.Node.Key & "');" & _
                                       "</script>"))
    End Sub

    Private Sub tvmec_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvmec.SelectedNodeChanged
        Dim nodeArgs As squishyTREE.TreeViewNodeClickEventArgs
        nodeArgs = e
        jsPc.Controls.Add(New LiteralControl("<script>" & _
                                       "jumpToSource('" & nodeArgs.Node.Key & "');" & _
                                       "</script>"))
    End Sub
End Class
