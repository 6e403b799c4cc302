' Stand-in for the TreeView of the old IE web controls (Microsoft.Web.UI.WebControls): the nodes render
' as a plain nested list of links. The nodes live in the view state; the selected node index (a dotted
' path such as "0.2") and the ticked check boxes come back with each post. A click on a node without
' NavigateUrl selects it and runs the tree's onselectedindexchange attribute (node = the clicked link,
' with data-id and data-index).
Imports System.Web.UI

Public Class TreeNode
    Public Text As String = ""
    Public ID As String = ""
    Public CheckBox As Boolean
    Public Checked As Boolean
    Public Expanded As Boolean
    Public ImageUrl As String = ""
    Public ExpandedImageUrl As String = ""
    Public NavigateUrl As String = ""
    Public Target As String = ""
    Public Type As String = ""
    Friend mParent As Object
    Private ReadOnly mNodes As New TreeNodeCollection(Me)

    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return mNodes
        End Get
    End Property

    ''' <summary>The node above, or the TreeView for a top-level node.</summary>
    Public ReadOnly Property Parent() As Object
        Get
            Return mParent
        End Get
    End Property

    Friend Function Save() As Object()
        Dim kids As New ArrayList
        For Each n As TreeNode In mNodes
            kids.Add(n.Save())
        Next
        Return New Object() {Text, ID, CheckBox, Checked, Expanded, ImageUrl, NavigateUrl, Target, Type, kids}
    End Function

    Friend Shared Function Load(ByVal o() As Object) As TreeNode
        Dim n As New TreeNode With {.Text = CStr(o(0)), .ID = CStr(o(1)), .CheckBox = CBool(o(2)), .Checked = CBool(o(3)),
            .Expanded = CBool(o(4)), .ImageUrl = CStr(o(5)), .NavigateUrl = CStr(o(6)), .Target = CStr(o(7)), .Type = CStr(o(8))}
        For Each k As Object() In CType(o(9), ArrayList)
            n.Nodes.Add(Load(k))
        Next
        Return n
    End Function
End Class

Public Class TreeNodeCollection
    Inherits CollectionBase
    Private ReadOnly mOwner As Object

    Friend Sub New(ByVal owner As Object)
        mOwner = owner
    End Sub

    Public Sub Add(ByVal node As TreeNode)
        node.mParent = mOwner
        List.Add(node)
    End Sub

    Public Sub AddAt(ByVal index As Integer, ByVal node As TreeNode)
        node.mParent = mOwner
        List.Insert(index, node)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As TreeNode
        Get
            Return CType(List(index), TreeNode)
        End Get
    End Property
End Class

Public Class TreeView
    Inherits System.Web.UI.WebControls.WebControl
    Implements IPostBackDataHandler

    Private ReadOnly mNodes As New TreeNodeCollection(Me)
    Public SystemImagesPath As String = ""
    Public Target As String = ""
    Public ImageUrl As String = ""
    Public ExpandedImageUrl As String = ""

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub

    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            Return mNodes
        End Get
    End Property

    Public Property SelectedNodeIndex() As String
        Get
            Return If(CStr(ViewState("sel")), "0")
        End Get
        Set(ByVal value As String)
            ViewState("sel") = value
        End Set
    End Property

    Protected Overrides Function SaveViewState() As Object
        Dim l As New ArrayList
        For Each n As TreeNode In mNodes
            l.Add(n.Save())
        Next
        Return New Pair(MyBase.SaveViewState(), l)
    End Function

    Protected Overrides Sub LoadViewState(ByVal state As Object)
        Dim p As Pair = CType(state, Pair)
        MyBase.LoadViewState(p.First)
        mNodes.Clear()
        For Each o As Object() In CType(p.Second, ArrayList)
            mNodes.Add(TreeNode.Load(o))
        Next
    End Sub

    ''' <summary>
    ''' LoadPostData always returns False, so RaisePostDataChangedEvent, which is empty here, is
    ''' never called. Unlike the IE web controls TreeView, this stub raises no SelectedIndexChange
    ''' or Check server event. A post only updates SelectedNodeIndex and the Checked value of each
    ''' check-box node.
    ''' </summary>
    Public Function LoadPostData(ByVal postDataKey As String, ByVal post As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
        SelectedNodeIndex = post(postDataKey)
        Dim ticked As String = "," & post(postDataKey & "$c") & ","
        SetChecks(mNodes, "", ticked)
        Return False
    End Function

    Private Shared Sub SetChecks(ByVal nodes As TreeNodeCollection, ByVal prefix As String, ByVal ticked As String)
        For i As Integer = 0 To nodes.Count - 1
            Dim idx As String = prefix & i
            If nodes(i).CheckBox Then nodes(i).Checked = ticked.Contains("," & idx & ",")
            SetChecks(nodes(i).Nodes, idx & ".", ticked)
        Next
    End Sub

    Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
        Page.ClientScript.RegisterClientScriptBlock(GetType(TreeView), "tv",
            "function __tvSelect(a){var d=a;while(!d.getAttribute('data-tree'))d=d.parentNode;" &
            "d.getElementsByTagName('input')[0].value=a.getAttribute('data-index');" &
            "var h=d.getAttribute('onselectedindexchange');if(h)new Function('node',h).call(d,a);return false;}", True)
    End Sub

    Protected Overrides Sub AddAttributesToRender(ByVal w As HtmlTextWriter)
        MyBase.AddAttributesToRender(w)
        w.AddAttribute("data-tree", "1")
    End Sub

    Protected Overrides Sub RenderContents(ByVal w As HtmlTextWriter)
        w.AddAttribute(HtmlTextWriterAttribute.Type, "hidden")
        w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        w.AddAttribute(HtmlTextWriterAttribute.Value, SelectedNodeIndex)
        w.RenderBeginTag(HtmlTextWriterTag.Input)
        w.RenderEndTag()
        RenderNodes(w, mNodes, "")
    End Sub

    ''' <summary>
    ''' Every child list is written out whatever the node's Expanded value is, and ExpandedImageUrl
    ''' is never drawn. The IE web controls TreeView shows children only under expanded nodes and
    ''' lets the user expand and collapse them, which this stub does not.
    ''' </summary>
    Private Sub RenderNodes(ByVal w As HtmlTextWriter, ByVal nodes As TreeNodeCollection, ByVal prefix As String)
        If nodes.Count = 0 Then Return
        w.RenderBeginTag(HtmlTextWriterTag.Ul)
        For i As Integer = 0 To nodes.Count - 1
            Dim n As TreeNode = nodes(i)
            Dim idx As String = prefix & i
            w.RenderBeginTag(HtmlTextWriterTag.Li)
            If n.CheckBox Then
                w.AddAttribute(HtmlTextWriterAttribute.Type, "checkbox")
                w.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID & "$c")
                w.AddAttribute(HtmlTextWriterAttribute.Value, idx)
                If n.Checked Then w.AddAttribute(HtmlTextWriterAttribute.Checked, "checked")
                w.RenderBeginTag(HtmlTextWriterTag.Input)
                w.RenderEndTag()
            End If
            If n.ImageUrl <> "" Then
                w.AddAttribute(HtmlTextWriterAttribute.Src, n.ImageUrl)
                w.AddAttribute(HtmlTextWriterAttribute.Alt, "")
                w.RenderBeginTag(HtmlTextWriterTag.Img)
                w.RenderEndTag()
            End If
            w.AddAttribute("data-index", idx)
            w.AddAttribute("data-id", n.ID)
            If idx = SelectedNodeIndex Then w.AddAttribute(HtmlTextWriterAttribute.Class, "selected")
            If n.NavigateUrl <> "" Then
                w.AddAttribute(HtmlTextWriterAttribute.Href, n.NavigateUrl)
                Dim t As String = If(n.Target <> "", n.Target, Target)
                If t <> "" Then w.AddAttribute(HtmlTextWriterAttribute.Target, t)
            Else
                w.AddAttribute(HtmlTextWriterAttribute.Href, "#")
                w.AddAttribute(HtmlTextWriterAttribute.Onclick, "return __tvSelect(this)")
            End If
            w.RenderBeginTag(HtmlTextWriterTag.A)
            w.WriteEncodedText(n.Text)
            w.RenderEndTag()
            RenderNodes(w, n.Nodes, idx & ".")
            w.RenderEndTag()
        Next
        w.RenderEndTag()
    End Sub
End Class
