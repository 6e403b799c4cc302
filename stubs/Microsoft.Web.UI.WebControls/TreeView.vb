' Stand-in for the IE web controls' TreeView (Microsoft.Web.UI.WebControls): the tree is drawn
' as a plain nested list; a node with a NavigateUrl is a link into its Target frame.
Imports System.Web
Imports System.Web.UI

Partial Public Class TreeNode
    Public Property Text As String = ""
    Public Property ID As String = ""
    Public Property Target As String = ""
    Public Property NavigateUrl As String = ""
    Public Property ImageUrl As String = ""
    Public Property ExpandedImageUrl As String = ""
    Public ReadOnly Property Nodes As New TreeNodeCollection
End Class

Partial Public Class TreeNodeCollection
    Friend ReadOnly mItems As New List(Of TreeNode)

    Public Sub Add(ByVal node As TreeNode)
        mItems.Add(node)
    End Sub

    Public Sub Clear()
        mItems.Clear()
    End Sub
End Class

Partial Public Class TreeView
    Inherits Global.System.Web.UI.WebControls.WebControl

    Public Property SystemImagesPath As String = ""
    Public Property Target As String = ""
    Public Property ImageUrl As String = ""
    Public Property ExpandedImageUrl As String = ""
    Public ReadOnly Property Nodes As New TreeNodeCollection

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Ul
        End Get
    End Property

    Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
        RenderNodes(w, Nodes)
    End Sub

    Private Sub RenderNodes(ByVal w As HtmlTextWriter, ByVal nodes As TreeNodeCollection)
        For Each n As TreeNode In nodes.mItems
            w.Write("<li>")
            Dim img As String = If(n.ImageUrl <> "", n.ImageUrl, ImageUrl)
            If img <> "" Then w.Write("<img src=""" & HttpUtility.HtmlAttributeEncode(img) & """ alt="""" /> ")
            If n.NavigateUrl <> "" Then
                Dim t As String = If(n.Target <> "", n.Target, Target)
                w.Write("<a href=""" & HttpUtility.HtmlAttributeEncode(n.NavigateUrl) & """" &
                        If(t <> "", " target=""" & HttpUtility.HtmlAttributeEncode(t) & """", "") & ">" &
                        HttpUtility.HtmlEncode(n.Text) & "</a>")
            Else
                w.Write("<span>" & HttpUtility.HtmlEncode(n.Text) & "</span>")
            End If
            If n.Nodes.mItems.Count > 0 Then
                w.Write("<ul>")
                RenderNodes(w, n.Nodes)
                w.Write("</ul>")
            End If
            w.Write("</li>")
        Next
    End Sub
End Class
