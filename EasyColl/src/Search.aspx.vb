Option Strict Off
Option Explicit On 

Imports System.Web.UI.WebControls

Public Class Search
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents txtSearch As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSearch As System.Web.UI.WebControls.Button
    Protected WithEvents tblResult As System.Web.UI.WebControls.Table
    Protected WithEvents lblcount As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Rows are built only when the button is clicked, so the result table is empty on the first
    ''' display and after postbacks that come from other controls.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        PerformSearch()
    End Sub

    ''' <summary>
    ''' Runs one query for files in the session's workspace, then renders each match as four table
    ''' rows. lblcount reports how many files matched.
    ''' </summary>
    Private Sub PerformSearch()
        Dim objReader As OleDb.OleDbDataReader
        Dim objData As New DataAccess
        ' Trim removes outer spaces, and doubling each single quote keeps the term inside the
        ' quoted LIKE patterns below. For example, input " O'Brien " becomes O''Brien in the SQL
        ' text.
        Dim strText As String = Trim(txtSearch.Text).Replace("'", "''")
        Dim strSQL As String
        Dim intCount As Integer
        Try
            ' The two correlated subqueries take iDate and iTime from the FileHistory row with the
            ' highest rid for each file. With an empty term, both patterns become '%%', which
            ' matches every non-null name or description in the workspace.
            strSQL = "SELECT rid,cname,cdesc,kfolder,(select top 1 FileHistory.iDate from FileHistory where FileHistory.kFiles = Files.rid order by FileHistory.rid desc) as iDate, (select top 1 FileHistory.iTime from FileHistory where FileHistory.kFiles = Files.rid order by FileHistory.rid desc) as iTime from Files where Files.kworkspace =" & Session("WSID") & " and (cname like '%" & strText & "%' or cDesc like '%" & strText & "%')"
            objReader = objData.GetDataReader(strSQL)
            Dim objRow1, objRow2, objRow3, objRow4 As TableRow
            Dim objCell0, objCell1, objCell2, objCell3 As TableCell
            ' Each match adds four rows: a 20-pixel spacer, then icon/link/date, then description,
            ' then location.
            While objReader.Read()
                objRow1 = New TableRow
                objRow2 = New TableRow
                objRow3 = New TableRow
                objRow4 = New TableRow
                objCell0 = New TableCell
                objCell1 = New TableCell
                objCell2 = New TableCell
                objCell3 = New TableCell
                objCell0.Height = Unit.Pixel(20)
                objCell0.Text = "&nbsp;"
                objRow1.Cells.Add(objCell0)
                ' GetFileIcon gets the raw cname, while the visible link text is HTML-encoded.
                ' GetDateTime combines the latest history date and time selected by the query.
                objCell1.Text = "<img src=""" & GetFileIcon(objReader("cname")) & """>&nbsp;<a href=FileDetails.aspx?fileid=" & objReader("rid") & ">" & Server.HtmlEncode(Convert.ToString(objReader("cname"))) & "</a>&nbsp;&nbsp;&nbsp;" & _
                "<font color=green>Last Modified On: " & GetDateTime(objReader("iDate"), objReader("iTime")) & "</font>"
                objRow2.Cells.Add(objCell1)
                objCell2.Text = Server.HtmlEncode(Convert.ToString(objReader("cdesc")))
                objRow3.Cells.Add(objCell2)
                ' The same kFolder value feeds both GetFileLocation for the label and the folderid
                ' parameter of the Open Folder link.
                objCell3.Text = "Location: <font color=green>" & Server.HtmlEncode(GetFileLocation(objReader("kFolder"))) & "</font> - <a href=ListFiles.aspx?folderid=" & objReader("kFolder") & ">Open Folder</a>"
                objRow4.Cells.Add(objCell3)
                tblResult.Rows.Add(objRow1)
                tblResult.Rows.Add(objRow2)
                tblResult.Rows.Add(objRow3)
                tblResult.Rows.Add(objRow4)
                intCount += 1
            End While
            ' If an exception occurs, the code skips this line, so the label keeps its previous
            ' text.
            lblcount.Text = "<b>Result: " & intCount & " Files Found</b>"

        Catch ex As Exception
            ' The exception is logged but not rethrown, so the page still renders whatever rows
            ' were added before the failure.
            LogError(ex)
        Finally

            ' objReader is still Nothing if GetDataReader threw, which is why the code tests it
            ' before Close.
            If Not objReader Is Nothing Then objReader.Close()
            objData = Nothing
        End Try

    End Sub

End Class
