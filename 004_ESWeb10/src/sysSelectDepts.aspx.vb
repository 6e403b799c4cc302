' Two pages draw the department hierarchy as a tree. sysSelectDepts shows a checkbox on each node
' and pre-ticks departments whose ids arrive in the dept query parameter. sysDeptsSet shows an
' icon tree and points a frame at a grid page for the selected department. Both load rows with
' ESDepts.GetAll, and BuildData folds each row into a Hashtable of nodeValue entries keyed by a
' letter prefix plus the id. showTree then walks that table recursively, starting from the
' children of the key for id 0. In sysSelectDepts, InitData stores settings in ViewState before
' BuildTree reads them; in sysDeptsSet, BuildTree runs first because InitData reads the finished
' tree's selection.
Option Strict Off
Option Explicit On
Imports System.Web
Imports System.Data.OleDb
Imports Microsoft.Web.UI.WebControls

Public Class sysSelectDepts
    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "

    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents hidnoMulti As System.Web.UI.HtmlControls.HtmlInputHidden

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' A typed accessor over the current request's profile; DirectCast throws an
    ''' InvalidCastException rather than returning Nothing if the object is not a DefaultProfile.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return DirectCast(HttpContext.Current.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' This is a Structure, so reading an entry from the Hashtable yields a copy, and BuildData
    ''' must write each changed copy back. A key whose own row has not been seen yet keeps parent
    ''' and text as Nothing.
    ''' </summary>
    Public Structure nodeValue
        Dim parent As String               '父节点的key
        Dim children() As String           '子节点的key
        Dim text As String                 '节点显示内容 
    End Structure

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("conn") Is Nothing Then
            errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If

        If Not mRm Is Nothing Then
            Me.Page.DataBind()
        End If

        ' The tree is filled only on the first request; postbacks do not rebuild it.
        If Not IsPostBack Then

            InitData()
            Call BuildTree()
        End If
    End Sub

    ''' <summary>
    ''' Copies query-string options into ViewState, and noMulti into the hidden field sent to the
    ''' browser, so they survive postbacks. An absent parameter becomes an empty string or False,
    ''' and isAllowOuter and onlyOuter are True only for the exact value "1".
    ''' </summary>
    Private Sub InitData()
        '检查show字段
        If Not Request.QueryString("dept") Is Nothing Then
            ViewState("dept") = Server.UrlDecode(Request.QueryString("dept"))
        Else
            ViewState("dept") = ""
        End If

        If Not Request.QueryString("rootDeptId") Is Nothing Then
            ViewState("rootDeptId") = Request.QueryString("rootDeptId")
        Else
            ViewState("rootDeptId") = ""
        End If

        If Not Request.QueryString("noMulti") Is Nothing Then
            hidnoMulti.Value = Request.QueryString("noMulti")
        Else
            hidnoMulti.Value = ""
        End If
        ''相关外部单位
        If Not Request.QueryString("isAllowOuter") Is Nothing Then
            ViewState("isAllowOuter") = (Request.QueryString("isAllowOuter") = "1")
        Else
            ViewState("isAllowOuter") = False
        End If

        If Not Request.QueryString("onlyOuter") Is Nothing Then
            ViewState("onlyOuter") = (Request.QueryString("onlyOuter") = "1")
        Else
            ViewState("onlyOuter") = False
        End If
        '处室取处室root
        If thisConn.m_login.isDeptAdmin And Not thisConn.m_login.isAdmin Then
            ViewState("rootDeptId") = thisConn.m_login.chargeDeptId
        End If
    End Sub
    ''' <summary>
    ''' GetAll's first argument picks the rows: 1 when both isAllowOuter and onlyOuter are set, -1
    ''' when only isAllowOuter is set, and 0 otherwise, so onlyOuter counts only when isAllowOuter
    ''' is True. Any failure GetAll reports goes to errDebug and leaves the tree empty.
    ''' </summary>
    Private Sub BuildTree()
        Dim ii As Integer
        Dim oDepts As New ESSa10.ESDepts
        Dim oHash As New Hashtable
        Dim vChildren As String
        Dim node As nodeValue
        Dim allChildren() As String
        Try
            Call oDepts.conn(thisConn.m_State)
            If ViewState("isAllowOuter") Then
                '需要提取外部单位
                If ViewState("onlyOuter") Then
                    '只提取外部单位

                    If Not oDepts.GetAll(1, ViewState("rootDeptId")) Then
                        errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                        Exit Sub
                    End If
                Else
                    '提取所有  单位 -1
                    If Not oDepts.GetAll(-1, ViewState("rootDeptId")) Then
                        errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                        Exit Sub
                    End If
                End If
            Else
                '不需要外部单位
                If Not oDepts.GetAll(0, ViewState("rootDeptId")) Then
                    errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If

            End If

            If oDepts.Count = 0 Then
                Exit Sub
            End If

            For ii = 1 To oDepts.Count
                With oDepts.Item(ii)
                    '组织后台数据
                    Call BuildData(oHash, "T" & .Id, "T" & .superId, .Name)
                End With
            Next

            '绑定树形结构
            node = oHash("T0")
            ' The top-level nodes are the recorded children of T0, that is departments whose
            ' superId is 0, in the order their rows were read.
            allChildren = node.children
            For Each vChildren In allChildren
                Call showTree(tvTreeView.Nodes, oHash, vChildren)
            Next

        Catch ex As Exception
            ' The new exception carries the original's full text, stack trace included, as its
            ' message; the original exception type is not kept.
            Throw New Exception(ex.ToString)
        Finally
            oDepts = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Either key may arrive before its own row, so a blank placeholder is inserted and filled in
    ''' later. Example: rows (Id 7, superId 5) then (Id 5, superId 0). The first creates T7 and a
    ''' placeholder T5 whose children are [T7]. The second finds T5 with no parent, sets its parent
    ''' to T0 and its text, and appends T5 to T0's children while keeping [T7].
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim blnChildExists As Boolean = True '默认子键存在
        Dim blnParentExists As Boolean = True '默认父键存在
        Dim node As New nodeValue
        Dim parentNode As nodeValue

        If Not oHash.ContainsKey(sKey) Then
            ' Adding the same structure value under two keys is harmless, because each Add boxes
            ' its own copy.
            oHash.Add(sKey, node)  '默认一个空白的
            blnChildExists = False '子键不存在
        End If

        ' When both keys already existed and the row's key already has a parent, the row is a
        ' repeat and the check below skips it, so it is not appended to the parent's children
        ' twice.
        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, node) '默认一个空白的
            blnParentExists = False '父键不存在
        End If

        '全部存在，不再处理
        If blnChildExists And blnParentExists And Not CType(oHash(sKey), nodeValue).parent Is Nothing Then Exit Sub

        '建立父子集关系
        '1、取节点
        node = oHash(sKey)
        '2、构造节点
        node.parent = sFKey
        node.text = sText


        '查找父节点
        parentNode = oHash(sFKey)  '得到父节点

        '一样处理
        If parentNode.children Is Nothing Then
            ' Children grow by one slot per row, so their order matches the order in which GetAll
            ' returned the rows.
            ReDim parentNode.children(0) '父节点无子集，重新定义
        Else
            ReDim Preserve parentNode.children(UBound(parentNode.children) + 1) '已有子节点，扩展一下
        End If

        parentNode.children(UBound(parentNode.children)) = sKey  '赋初值
        '设置节点
        oHash(sKey) = node
        ' node and parentNode are copies, so only these write-backs make the parent link and the
        ' new child entry persist in the table.
        oHash(sFKey) = parentNode '重新设置节点

    End Sub

    ''' <summary>
    ''' Adds oRootKey and its whole subtree depth-first under the given collection; a key absent
    ''' from the table adds nothing.
    ''' </summary>
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim vChildren As String
        Dim newnode As TreeNode
        Dim node As nodeValue

        If Not oNodes.ContainsKey(oRootKey) Then Exit Sub

        newnode = New TreeNode

        node = oNodes(oRootKey)

        newnode.CheckBox = True
        newnode.Expanded = True
        newnode.Text = node.text
        newnode.ID = oRootKey
        If ViewState("dept") <> "" Then
            ' Wrapping both sides in commas matches whole list items only. With dept "3,15", key
            ' T15 gives ",15,", which is found in ",3,15,", while T5 gives ",5,", which is not.
            If InStr("," & ViewState("dept") & ",", "," & oRootKey.Replace("T", "") & ",") > 0 Then
                newnode.Checked = True
            End If
        End If

        nodes.Add(newnode)
        ' A placeholder that never gained children becomes a leaf; any node named as some row's
        ' parent becomes nonLeaf, and its children are drawn beneath it.
        If node.children Is Nothing Then
            newnode.Type = "leaf"
        Else
            newnode.Type = "nonLeaf"
            For Each vChildren In node.children
                showTree(newnode.Nodes, oNodes, vChildren)
            Next
        End If

    End Sub
End Class

Public Class sysDeptsSet

    Inherits ESBasePage

#Region " Web 窗体设计器生成的代码 "

    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents frmGrd As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents frmDepts As System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return DirectCast(HttpContext.Current.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#End Region

    Public Structure nodeValue
        Dim parent As String               '父节点的key
        Dim children() As String           '子节点的key
        Dim text As String                 '节点显示内容 
    End Structure

    Private m_oXml As New Xml.XmlDocument() '定义菜单XML
    Private m_oMenuRoot As Xml.XmlElement   '菜单根

    '枚举人员信息表格的列
    Private Enum Enum_grdCol
        col_checked = 0     '选择意见
        col_no = 1          '人员编号
        col_name = 2       '人员名称
        col_isorg = 3      '是否为机关的标识
    End Enum

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Here the data binding and the session check run only on the first request.
        If Not IsPostBack Then
            If Not mRm Is Nothing Then
                Me.Page.DataBind()
            End If

            If Session("conn") Is Nothing Then
                errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
            Call BuildTree()
            Call InitData()


        End If
    End Sub

    Private Sub InitData()
        Dim deptId As String
        Dim deptName As String

        ' SelectedNodeIndex is a string; an empty value means no selection, and the frame src is
        ' left unset.
        If tvTreeView.SelectedNodeIndex = "" Then
            Exit Sub
        End If

        ' With Option Strict Off the string index is compared numerically, so only the selection
        ' "0", the first top-level node, fills the id and name; otherwise both stay Nothing.
        If tvTreeView.SelectedNodeIndex = 0 Then
            ' Mid from position 2 drops the one-letter T or O prefix, e.g. node ID T12 gives 12.
            deptId = Mid(tvTreeView.Nodes.Item(tvTreeView.SelectedNodeIndex).ID, 2)
            deptName = tvTreeView.Nodes.Item(tvTreeView.SelectedNodeIndex).Text
        End If
        '对记录集遍历，将必要的数据显示在LB表中
        frmGrd.Attributes.Add("src", "../sys/sysShowGrd.aspx?t=dept&rootDeptId=" & deptId & "&rootDeptName=" & Server.UrlEncode(deptName))

    End Sub

    ''' <summary>
    ''' ESHome.AllowOuter, not the query string, decides whether outer units are loaded, and the
    ''' whole hierarchy is read because no root id is passed.
    ''' </summary>
    Private Sub BuildTree()
        Dim ii As Integer
        Dim oDepts As New ESSa10.ESDepts
        Dim oHome As New ESSa10.ESHome
        Dim oHash As Hashtable
        Dim vChildren As String
        Dim allTChildren() As String
        Dim allOChildren() As String
        Dim node As nodeValue
        Dim vOChildren As String
        oHash = New Hashtable
        Try
            Call oDepts.conn(thisConn.m_State)
            Call oHome.conn(thisConn.m_State)

            If oHome.AllowOuter Then
                '需要提取外部单位
                If Not oDepts.GetAll(-1, "") Then
                    errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If
            Else
                '不需要外部单位
                If Not oDepts.GetAll(0, "") Then
                    errDebug(Me, oDepts.errNumber, oDepts.errDescription, True)
                    Exit Sub
                End If

            End If

            If oDepts.Count = 0 Then
                Exit Sub
            End If

            For ii = 1 To oDepts.Count
                With oDepts.Item(ii)
                    '区分内外部单位，内外部单位的主键为O,T 分开，否则外部单位可能与内部单位的主键相同，造成主键重复。
                    If .IsOuter Then
                        '组织后台数据
                        Call BuildData(oHash, "O" & .Id, "O" & .superId, .Name)
                    Else
                        Call BuildData(oHash, "T" & .Id, "T" & .superId, .Name)
                    End If
                End With
            Next

            '绑定内部单位树形结构
            node = oHash("T0")
            ' Either root may be absent, for example O0 when no outer units exist. The lookup then
            ' gives Nothing, which becomes an empty nodeValue, so its children are Nothing and the
            ' Is Nothing check skips the loop.
            allTChildren = node.children
            If Not allTChildren Is Nothing Then
                For Each vChildren In allTChildren
                    Call showTree(tvTreeView.Nodes, oHash, vChildren)
                Next
            End If

            '绑定外部单位树形结构
            node = oHash("O0")
            ' Outer trees are added after the inner ones, at the same top level of the TreeView.
            allOChildren = node.children
            If Not allOChildren Is Nothing Then
                For Each vOChildren In allOChildren
                    Call showTree(tvTreeView.Nodes, oHash, vOChildren)
                Next
            End If

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oDepts = Nothing
            oHome = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Same placeholder-and-write-back logic as on the selection page. Because keys carry the T or
    ''' O prefix, an inner and an outer unit with the same Id land in separate entries and separate
    ''' hierarchies.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim blnChildExists As Boolean = True '默认子键存在
        Dim blnParentExists As Boolean = True '默认父键存在
        Dim node As New nodeValue
        Dim parentNode As nodeValue

        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, node)  '默认一个空白的
            blnChildExists = False '子键不存在
        End If

        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, node) '默认一个空白的
            blnParentExists = False '父键不存在
        End If

        '全部存在，不再处理
        If blnChildExists And blnParentExists And Not CType(oHash(sKey), nodeValue).parent Is Nothing Then Exit Sub

        '建立父子集关系
        '1、取节点
        node = oHash(sKey)
        '2、构造节点
        node.parent = sFKey
        node.text = sText


        '查找父节点
        parentNode = oHash(sFKey)  '得到父节点

        '一样处理
        If parentNode.children Is Nothing Then
            ReDim parentNode.children(0) '父节点无子集，重新定义
        Else
            ReDim Preserve parentNode.children(UBound(parentNode.children) + 1) '已有子节点，扩展一下
        End If

        parentNode.children(UBound(parentNode.children)) = sKey  '赋初值
        '设置节点
        oHash(sKey) = node
        oHash(sFKey) = parentNode '重新设置节点

    End Sub

    ''' <summary>
    ''' Unlike the selection page, nodes have no checkbox and carry a department icon.
    ''' </summary>
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim vChildren As String
        Dim newnode As TreeNode
        Dim node As nodeValue

        If Not oNodes.ContainsKey(oRootKey) Then Exit Sub

        newnode = New TreeNode

        node = oNodes(oRootKey)

        newnode.Expanded = True
        newnode.Text = node.text
        newnode.ID = oRootKey
        newnode.ImageUrl = "../images/dept.jpg"
        If ViewState("dept") <> "" Then
            ' Here the pre-check compares the node's display text, not its id, against whole items
            ' of the comma list in ViewState dept.
            If InStr("," & ViewState("dept") & ",", "," & node.text & ",") > 0 Then
                newnode.Checked = True
            End If
        End If

        nodes.Add(newnode)
        If node.children Is Nothing Then
            newnode.Type = "leaf"
        Else
            newnode.Type = "nonLeaf"
            For Each vChildren In node.children
                showTree(newnode.Nodes, oNodes, vChildren)
            Next
        End If

    End Sub
End Class
