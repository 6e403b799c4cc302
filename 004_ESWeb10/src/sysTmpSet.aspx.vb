''' <summary>
''' Shows a tree of template classes read from the database and points an embedded frame at a list
''' page for the selected node. On the first request with a live session, BuildTree reads every
''' class record. BuildData indexes the records in a Hashtable keyed by "T" plus id, with parent and
''' child links. showTree then recursively turns that table into TreeView nodes under a fixed root.
''' InitData afterwards sets the frame's src from the selected node's ID.
''' </summary>
Public Class sysTmpSet
    Inherits ESBasePage
    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents frmGrd As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tree and the frame are built only on the first request; later postbacks rely on the
        ' TreeView's own state.
        If Not Page.IsPostBack Then

            If Not mRm Is Nothing Then
                Page.DataBind()
            End If

            If Session("conn") Is Nothing Then 'SessionTimeOut
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Else
                BuildTree()

                InitData()
            End If
        End If
    End Sub
    Private Sub InitData()
        Dim sNodeID As String
        If tvTreeView.SelectedNodeIndex = "" Then Exit Sub
        If tvTreeView.SelectedNodeIndex >= 0 Then
            sNodeID = tvTreeView.Nodes.Item(tvTreeView.SelectedNodeIndex).ID
        End If
        '显示列表
        frmGrd.Attributes.Add("src", "../sys/sysShowTmpList.aspx?n=" + Server.UrlEncode(sNodeID))
    End Sub
    Private Sub BuildTree()
        '从数据库中构建树
        Dim oTmp As New ESCore.ESTmpClassClass
        Dim oHash As New Hashtable
        Dim s As String
        Dim sChildren As String()
        Dim [oN] As Microsoft.Web.UI.WebControls.TreeNode
        Dim oE As Exception
        Dim i As Integer
        Try
            oTmp.conn(thisConn.m_state)
            With oTmp
                If .GetAll(0, False) = False Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                Else
                    ' Records may arrive in any order, because BuildData links each child to its
                    ' parent key whether or not the parent's own record has been seen yet.
                    For i = 1 To .Count
                        BuildData(oHash, "T" & .item(i).id, "T" & .item(i).SuperId, .item(i).name)
                    Next

                    '创建根目录
                    [oN] = New Microsoft.Web.UI.WebControls.TreeNode
                    [oN].Text = mRm.GetString("S00107")
                    ' "T-1" matches no hash key. The real top level is the children of "T0", that
                    ' is, the records whose SuperId is 0.
                    [oN].ID = "T-1"
                    [oN].ImageUrl = "../images/i03.gif"
                    tvTreeView.Nodes.AddAt(0, [oN])
                    ' If no record has SuperId 0, the lookup returns Nothing, which converts to an
                    ' empty nodeValue whose children is Nothing, so the root is left without
                    ' children.
                    sChildren = CType(oHash("T0"), nodeValue).children
                    If Not sChildren Is Nothing Then
                        For Each s In sChildren
                            showTree(tvTreeView.Nodes.Item(0).Nodes, oHash, s)
                        Next
                    End If
                End If
            End With
        Catch oE
            ' The wrapper carries the full text of the original exception, including its stack
            ' trace, in a plain Exception.
            Throw New Exception(oE.ToString)
        Finally
            oTmp = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Example: if a record with id 7 and SuperId 5 comes first, "T7" is added with parent "T5",
    ''' and "T5" is added as a placeholder with no parent and children {"T7"}. When id 5 with
    ''' SuperId 0 arrives later, "T5" still has no parent, so it gets its parent and text, keeps its
    ''' children, and is appended to the children of "T0".
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        '用Hash的方法加入记录，同时形成结构，类似树表
        Dim mynodeValue As nodeValue

        Dim bKey As Boolean = True
        Dim bFKey As Boolean = True
        Dim oV As nodeValue
        Dim oFV As nodeValue
        ' A key that is absent, or present only as a placeholder with no parent, still needs its
        ' parent and text filled in.
        If oHash.ContainsKey(sKey) = False Then
            oHash.Add(sKey, mynodeValue)
            bKey = False
        ElseIf CType(oHash.Item(sKey), nodeValue).parent Is Nothing Then
            bKey = False
        End If
        If oHash.ContainsKey(sFKey) = False Then
            oHash.Add(sFKey, mynodeValue)
            bFKey = False
        End If
        ' When both keys already exist and sKey already has a parent, the record is a repeat and
        ' is skipped, so its parent never lists it twice.
        If bKey And bFKey Then
        Else
            oV = CType(oHash.Item(sKey), nodeValue)
            With oV
                .parent = sFKey
                .text = sText
            End With
            oFV = CType(oHash.Item(sFKey), nodeValue)
            With oFV
                If .children Is Nothing Then
                    ReDim .children(0)
                Else
                    ReDim Preserve .children(UBound(.children) + 1)
                End If
                .children(UBound(.children)) = sKey
            End With
            ' nodeValue is a structure, so the Hashtable holds boxed copies. The edits above
            ' change only the local copies and are lost unless these two lines write them back.
            oHash.Item(sKey) = oV
            oHash.Item(sFKey) = oFV
        End If
    End Sub
    Public Structure nodeValue
        Public parent As String
        Public children() As String
        Public text As String
    End Structure
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim oUserNode As Microsoft.Web.UI.WebControls.TreeNode
        Dim s As String
        Dim oV As nodeValue
        ' Keys with no entry end the recursion without adding a node.
        If oNodes.ContainsKey(oRootKey) = False Then Exit Sub
        oUserNode = New Microsoft.Web.UI.WebControls.TreeNode
        oV = CType(oNodes.Item(oRootKey), nodeValue)
        oUserNode.Expanded = True
        oUserNode.Text = oV.text
        oUserNode.ID = oRootKey
        oUserNode.ImageUrl = "../images/i03.gif"
        ' "dept" is a comma-separated list of node texts. Wrapping both sides in commas makes only
        ' whole names match, so "Sales" does not match "Sales2".
        If Me.ViewState("dept") <> "" Then
            If InStr("," & Me.ViewState("dept") & ",", "," & oV.text & ",") > 0 Then
                oUserNode.Checked = True
            End If
        End If
        nodes.Add(oUserNode)
        ' Nodes without children are marked as leaves. Other nodes are expanded recursively, depth
        ' first, in the order their children were recorded.
        If oV.children Is Nothing Then
            oUserNode.Type = "leaf"    '不可展开
        Else
            oUserNode.Type = "nonLeaf"  '可展开
            For Each s In oV.children
                showTree(oUserNode.Nodes, oNodes, s)
            Next
        End If
    End Sub


End Class
