' Stand-in for the IE web controls' TreeView: the nodes are drawn as a nested list of links.
' Each link carries its node index ("0", "0.1", ...) in an "index" attribute; the page's own
' client script (e.g. an onclick on the tree) decides what a click does. The selected node is bold.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TreeView
    Inherits WebControl

    Private ReadOnly mNodes As New TreeNodeCollection

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return mNodes
        End Get
    End Property

    ''' <summary>The index of the selected node, e.g. "0.1" (ViewState keeps it).</summary>
    Public Property SelectedNodeIndex() As String
        Get
            Return CStr(If(ViewState("SelectedNodeIndex"), "0"))
        End Get
        Set(ByVal value As String)
            ViewState("SelectedNodeIndex") = value
        End Set
    End Property

    Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
        RenderNodes(w, mNodes, "")
    End Sub

    Private Sub RenderNodes(ByVal w As HtmlTextWriter, ByVal nodes As TreeNodeCollection, ByVal prefix As String)
        If nodes.Count = 0 Then Return
        w.Write("<ul>")
        For i As Integer = 0 To nodes.Count - 1
            Dim n As TreeNode = nodes(i)
            Dim idx As String = prefix & i
            Dim text As String = HttpUtility.HtmlEncode(n.Text)
            If idx = SelectedNodeIndex Then text = "<b>" & text & "</b>"
            w.Write("<li><a href=""javascript:void(0)"" index=""" & idx & """>" & text & "</a>")
            If n.Expanded Then RenderNodes(w, n.Nodes, idx & ".")
            w.Write("</li>")
        Next
        w.Write("</ul>")
    End Sub
End Class

Partial Public Class TreeNode
    Private ReadOnly mNodes As New TreeNodeCollection

    Public Property Text() As String = ""
    Public Property Expanded() As Boolean

    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return mNodes
        End Get
    End Property
End Class

Partial Public Class TreeNodeCollection
    Inherits System.Collections.ObjectModel.Collection(Of TreeNode)

    Public Sub AddAt(ByVal index As Integer, ByVal node As TreeNode)
        Insert(index, node)
    End Sub
End Class
