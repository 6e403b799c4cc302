' Stand-in for the IE web controls' TreeView (Microsoft.Web.UI.WebControls): the nodes are drawn as
' a plain nested list. A node with a NavigateUrl is a link into its Target frame; any other node is a
' link that carries its index ("0", "0.1", ...) in an "index" attribute, for the page's own script.
' The selected node is bold; a node with a check box gets one carrying its ID.
Imports System.Web
Imports System.Web.UI

Partial Public Class TreeNode
    Public Property Text As String = ""
    Public Property ID As String = ""
    Public Property Target As String = ""
    Public Property NavigateUrl As String = ""
    Public Property ImageUrl As String = ""
    Public Property ExpandedImageUrl As String = ""
    Public Property Expanded As Boolean
    Public ReadOnly Property Nodes As New TreeNodeCollection
End Class

Partial Public Class TreeNodeCollection
    Inherits System.Collections.ObjectModel.Collection(Of TreeNode)

    Public Sub AddAt(ByVal index As Integer, ByVal node As TreeNode)
        Insert(index, node)
    End Sub
End Class

Partial Public Class TreeView
    Inherits Global.System.Web.UI.WebControls.WebControl

    Public Property SystemImagesPath As String = ""
    Public Property Target As String = ""
    Public Property ImageUrl As String = ""
    Public Property ExpandedImageUrl As String = ""
    Public ReadOnly Property Nodes As New TreeNodeCollection

    ''' <summary>The index of the selected node, e.g. "0.1" (ViewState keeps it).</summary>
    Public Property SelectedNodeIndex() As String
        Get
            Return CStr(If(ViewState("SelectedNodeIndex"), "0"))
        End Get
        Set(ByVal value As String)
            ViewState("SelectedNodeIndex") = value
        End Set
    End Property

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Div
        End Get
    End Property

    Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
        RenderNodes(w, Nodes, "")
    End Sub

    Private Sub RenderNodes(ByVal w As HtmlTextWriter, ByVal nodes As TreeNodeCollection, ByVal prefix As String)
        If nodes.Count = 0 Then Return
        w.Write("<ul>")
        For i As Integer = 0 To nodes.Count - 1
            Dim n As TreeNode = nodes(i)
            Dim idx As String = prefix & i
            w.Write("<li>")
            Dim img As String = If(n.ImageUrl <> "", n.ImageUrl, ImageUrl)
            If img <> "" Then w.Write("<img src=""" & HttpUtility.HtmlAttributeEncode(img) & """ alt="""" /> ")
            If n.CheckBox Then w.Write("<input type=""checkbox"" value=""" & HttpUtility.HtmlAttributeEncode(n.ID) & """ /> ")
            Dim text As String = HttpUtility.HtmlEncode(n.Text)
            If idx = SelectedNodeIndex Then text = "<b>" & text & "</b>"
            If n.NavigateUrl <> "" Then
                Dim t As String = If(n.Target <> "", n.Target, Target)
                w.Write("<a href=""" & HttpUtility.HtmlAttributeEncode(n.NavigateUrl) & """" &
                        If(t <> "", " target=""" & HttpUtility.HtmlAttributeEncode(t) & """", "") & ">" & text & "</a>")
            Else
                w.Write("<a href=""javascript:void(0)"" index=""" & idx & """>" & text & "</a>")
            End If
            RenderNodes(w, n.Nodes, idx & ".")
            w.Write("</li>")
        Next
        w.Write("</ul>")
    End Sub
End Class
