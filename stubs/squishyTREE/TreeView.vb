' Stand-in for the squishyTREE tree view web control (not served by any package registry).
' It draws the XML bound by XmlBind as nested lists; a click on a node posts back and raises
' SelectedNodeChanged with the node. The bound XML is kept in ViewState across postbacks.
Namespace squishyWARE.WebComponents.squishyTREE

    Public Class TreeNode
        Public Key As String
        Public Text As String
    End Class

    Public Class TreeViewNodeClickEventArgs
        Inherits EventArgs
        Public ReadOnly Node As TreeNode

        Public Sub New(ByVal node As TreeNode)
            Me.Node = node
        End Sub
    End Class

    Public Class TreeView
        Inherits Control
        Implements IPostBackEventHandler

        Public Event TreeNodeChecked As EventHandler
        Public Event SelectedNodeChanged As EventHandler

        Public Sub XmlBind(ByVal doc As XmlDocument, ByVal textAttribute As String, ByVal keyAttribute As String)
            ViewState("xml") = doc.OuterXml
            ViewState("text") = textAttribute
            ViewState("key") = keyAttribute
        End Sub

        Private Function Bound() As XmlDocument
            Dim doc As New XmlDocument
            If ViewState("xml") IsNot Nothing Then doc.LoadXml(CStr(ViewState("xml")))
            Return doc
        End Function

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim element As XmlElement = Nothing
            If Bound().DocumentElement IsNot Nothing Then
                For Each candidate As XmlElement In Bound().DocumentElement.GetElementsByTagName("*")
                    If candidate.GetAttribute(CStr(ViewState("key"))) = eventArgument Then element = candidate : Exit For
                Next
            End If
            If element Is Nothing Then Return
            Dim node As New TreeNode
            node.Key = eventArgument
            node.Text = element.GetAttribute(CStr(ViewState("text")))
            RaiseEvent SelectedNodeChanged(Me, New TreeViewNodeClickEventArgs(node))
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<div id=""" & ClientID & """>")
            If Bound().DocumentElement IsNot Nothing Then RenderNodes(writer, Bound().DocumentElement)
            writer.Write("</div>")
        End Sub

        Private Sub RenderNodes(ByVal writer As HtmlTextWriter, ByVal parent As XmlElement)
            If Not parent.HasChildNodes Then Return
            writer.Write("<ul>")
            For Each child As XmlNode In parent.ChildNodes
                Dim element As XmlElement = TryCast(child, XmlElement)
                If element Is Nothing Then Continue For
                writer.Write("<li><a href=""javascript:" & Page.ClientScript.GetPostBackEventReference(Me, element.GetAttribute(CStr(ViewState("key")))).Replace("""", "&quot;") & """>")
                writer.WriteEncodedText(element.GetAttribute(CStr(ViewState("text"))))
                writer.Write("</a>")
                RenderNodes(writer, element)
                writer.Write("</li>")
            Next
            writer.Write("</ul>")
        End Sub
    End Class

End Namespace
