''' <summary>
''' A user-picker page that lists users in a grid, filtered by a department chosen from a department
''' tree. On the first request it copies query-string options into hidden fields and view state,
''' builds the tree, then fills the grid. On postbacks it refills the grid and restores the tree's
''' selected index from hidIds' companion field hidIndex. Selections travel between client and
''' server in hidden fields (hidIds, hidInfo, hidbuiltInIds), which Page_PreRender reads to tick and
''' lock the row checkboxes. A department administrator who is not a full administrator is held to
''' the department they are in charge of.
''' </summary>
Public Class sysSelectUsers
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents tvTreeView As Microsoft.Web.UI.WebControls.TreeView
    Protected WithEvents grd As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents divUsers As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtNames As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents refreshSelf As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents hidIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidDNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidLogin As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidrootDeptId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidIndex As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidbuiltInIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidInfo As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private thisstyle As inc.styleInfo
    Private keyStyle As inc.esKeyNameForGet

    ''' <summary>
    ''' Gives typed access to the request's profile object through the current HttpContext.
    ''' </summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Without a "conn" session entry the page reports an error and stops. InitData must run before
    ''' BuildTree, because BuildTree reads rootDeptId and isAllowOuter from view state. BuildTree
    ''' must run before showData, because showData checks the tree's selection. ViewState("b") marks
    ''' the first request, so only then does showData seed hidInfo from hidIds.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If Not (mRm Is Nothing) Then
            Page.DataBind()
        End If
        If Page.IsPostBack = False Then
            ViewState("b") = True
            InitData()
            BuildTree()
            showData()
        Else
            ViewState("b") = False
            showData()
            ' This is assigned after showData, so the grid built in this request uses the
            ' SelectedNodeIndex the tree already had before this copy.
            If hidIndex.Value <> "" Then
                tvTreeView.SelectedNodeIndex = hidIndex.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each missing query parameter becomes "" or False, so later code can compare with "" without
    ''' null checks. Names, DNames and Logins are URL-decoded, while Ids and builtInIds are taken as
    ''' they are. isShowChecked and isAllowOuter are true only for the exact value "1".
    ''' </summary>
    Private Sub InitData()
        If Not Request.QueryString("Ids") Is Nothing Then
            hidIds.Value = Request.QueryString("Ids")
        Else
            hidIds.Value = ""
        End If
        If Not Request.QueryString("Names") Is Nothing Then
            hidNames.Value = Server.UrlDecode(Request.QueryString("Names"))
        Else
            hidNames.Value = ""
        End If
        If Not Request.QueryString("DNames") Is Nothing Then
            hidDNames.Value = Server.UrlDecode(Request.QueryString("DNames"))
        Else
            hidDNames.Value = ""
        End If
        If Not Request.QueryString("Logins") Is Nothing Then
            hidLogin.Value = Server.UrlDecode(Request.QueryString("Logins"))
        Else
            hidLogin.Value = ""
        End If
        If Not Request.QueryString("builtInIds") Is Nothing Then
            hidbuiltInIds.Value = Request.QueryString("builtInIds")
        Else
            hidbuiltInIds.Value = ""
        End If
        If Not Request.QueryString("SameRolesUid") Is Nothing Then
            ViewState("SameRolesUid") = Request.QueryString("SameRolesUid")
        Else
            ViewState("SameRolesUid") = ""
        End If
        If Not Request.QueryString("isShowChecked") Is Nothing Then
            ViewState("isShowChecked") = (Request.QueryString("isShowChecked") = "1")
        Else
            ViewState("isShowChecked") = False
        End If
        If Not Request.QueryString("isAllowOuter") Is Nothing Then
            ViewState("isAllowOuter") = (Request.QueryString("isAllowOuter") = "1")
        Else
            ViewState("isAllowOuter") = False
        End If
        If Not Request.QueryString("rootDeptId") Is Nothing Then
            hidrootDeptId.Value = Request.QueryString("rootDeptId")
            ViewState("rootDeptId") = Request.QueryString("rootDeptId")
        Else
            hidrootDeptId.Value = ""
            ViewState("rootDeptId") = ""
        End If
        ' For a department administrator this replaces any rootDeptId from the query string with
        ' their charged department.
        If thisConn.m_login.isDeptAdmin And Not thisConn.m_login.isAdmin Then
            ViewState("rootDeptId") = thisConn.m_login.chargeDeptId
            hidrootDeptId.Value = thisConn.m_login.chargeDeptId
        End If
    End Sub
    ''' <summary>
    ''' These are the cell positions used by grid_itemDataBound and Page_PreRender. Cell 0 is
    ''' expected to hold the row checkbox, and cell 1 the user id.
    ''' </summary>
    Private Enum Enum_tableCol
        col_checked = 0
        col_id = 1
        col_deptName = 2
        col_name = 3
        col_login = 4
    End Enum
    ''' <summary>
    ''' Gathers the same-role user ids when asked to, picks the department to filter on, loads the
    ''' users into a DataTable, and seeds hidInfo on the first request. It then either reruns itself
    ''' for the tree's selected department or binds the grid.
    ''' </summary>
    Private Sub showData()
        Dim i, j As Integer
        Dim wstr As String
        Dim oSelectSID As ESSa10.ESUsers = New ESSa10.ESUsersClass()
        Dim oSelect As ESSa10.ESRoles = New ESSa10.ESRolesClass()
        Dim oUsers As ESSa10.ESUsers = New ESSa10.ESUsersClass() '新建用户ESUsers
        Dim oRow As DataRow

        Dim wSelectUid As String = ""
        Dim oDt As New DataTable()
        Dim oDv As DataView
        Dim myFilter As ESSa10.CESType_FilterUser
        Dim userId As String  '构造已有权限用户的id-name的数组
        Dim userName As String  '临时变量 
        Dim userInfoTemp As String  '用于存放所有用户
        Try
            txtNames.Text = hidNames.Value

            ''''''判断是否是查看中阅读范围(所有岗位)，条件：SameRolesUid不为""
            If ViewState("SameRolesUid") <> "" Then  '需要取得所有同岗位人员的id，并存起

                ' wSelectUid is built as a comma-delimited list that starts and ends with a comma.
                ' For example, ids 5 and 9 give ",5,9,", so a search for ",5," matches only whole
                ' ids. A user found in two roles is listed twice, which does not affect the
                ' membership test.
                oSelect.conn(thisConn.m_state)
                oSelect.GetAllofUser(CShort(ViewState("SameRolesUid")), True)
                For i = 1 To oSelect.Count
                    oSelectSID = New ESSa10.ESUsersClass()
                    oSelectSID.conn(thisConn.m_state)
                    oSelectSID.GetAllInRole(oSelect.Item(i).Id, "")
                    For j = 1 To oSelectSID.Count
                        wSelectUid = wSelectUid & "," & oSelectSID.Item(j).Id
                    Next
                    oSelectSID = Nothing
                Next
                ' If no roles come back, wSelectUid is just ",", and the test at the user loop
                ' below then keeps no user.
                wSelectUid = wSelectUid & ","
            End If
            ''''''查询出所有用户
            oUsers.conn(thisConn.m_state)
            ' For a department administrator, an empty department with no tree selection falls
            ' back to the charged department. A posted department id that is neither the root nor
            ' a node of the built tree is also replaced by the charged department.
            If thisConn.m_login.isDeptAdmin And Not thisConn.m_login.isAdmin Then
                If hidrootDeptId.Value = "" Then
                    If tvTreeView.SelectedNodeIndex = "" Then
                        hidrootDeptId.Value = CStr(ViewState("rootDeptId"))
                    End If
                ElseIf hidrootDeptId.Value <> CStr(ViewState("rootDeptId")) AndAlso Not IsDeptInTree(tvTreeView.Nodes, hidrootDeptId.Value) Then
                    hidrootDeptId.Value = CStr(ViewState("rootDeptId"))
                End If
            End If
            ' The CInt/CStr round trip normalises the id, so "007" becomes "7". A non-numeric
            ' value throws and is rethrown by the Catch. With no department set, myFilter keeps
            ' its default field values.
            If hidrootDeptId.Value <> "" Then '部门管理员则只获取本部门及下属部门的所有用户
                myFilter.withSubDept = -1
                myFilter.deptId = CStr(CInt(hidrootDeptId.Value))
            End If
            oUsers.setFilter(myFilter)
            If (oUsers.GetAll() = False) Then
                errWindow.errDebug(Me, CStr(oUsers.errNumber), oUsers.errDescription, True)
                Exit Sub
            End If
            '取所有的用户信息到Datatable
            With oDt
                .Columns.Add(New DataColumn("id", GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00017"), GetType(String)))  '姓名
                .Columns.Add(New DataColumn(mRm.GetString("S00630"), GetType(String)))  '登录名
                .Columns.Add(New DataColumn(mRm.GetString("S00662"), GetType(String)))  '部门
            End With

            userInfoTemp = hidInfo.Value
            userId = hidIds.Value
            For i = 1 To oUsers.Count
                With oUsers.Item(i)
                    ' With no SameRolesUid every user is kept. Otherwise a user is kept only if
                    ' their id is in wSelectUid and is not the SameRolesUid value itself.
                    If ViewState("SameRolesUid") = "" Or (ViewState("SameRolesUid") <> "" And InStr(wSelectUid, "," & .Id & ",") > 0 And ViewState("SameRolesUid") <> .Id.ToString) Then
                        oRow = oDt.NewRow()
                        oRow(0) = .Id
                        oRow(1) = .Name
                        oRow(2) = .login
                        oRow(3) = .deptName
                        oDt.Rows.Add(oRow)

                        ' On the first request, each listed user whose id is in hidIds gets an
                        ' entry "id|name|dept|login" added to hidInfo. For example, with hidIds
                        ' "3,8", user 3 named Ann in Sales with login ann adds "3|Ann|Sales|ann".
                        If ViewState("b") = True Then
                            userName = .Id & "|" & .Name & "|" & .deptName & "|" & .login  '构造元素id号
                            If InStr("," & userId & ",", "," & .Id & ",") > 0 Then
                                If userInfoTemp = "" Then
                                    userInfoTemp = userName  '构造元素: &.Id&|&.Text&   '
                                Else
                                    ' Putting "," in front and "|" after the id matches the id
                                    ' only at the start of an entry. This stops a rerun of
                                    ' showData from adding a second copy.
                                    If InStr("," & userInfoTemp, "," & .Id & "|") = 0 Then
                                        userInfoTemp = userInfoTemp & "," & userName  '构造元素: &.Id&|&.Text&   '
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            Next
            oDv = New DataView(oDt)
            If ViewState("b") = True Then
                hidInfo.Value = userInfoTemp '为文本域赋值
            End If

            ' When no department is set yet but the tree has a selection, the table built so far
            ' is discarded. showData then reruns with the selected department, and because
            ' hidrootDeptId is no longer empty the rerun binds the grid.
            If hidrootDeptId.Value = "" And tvTreeView.SelectedNodeIndex <> "" Then
                '从树中选择部门
                hidrootDeptId.Value = GetTvNodeId()
                showData()
            Else
                setGrd(oDv)
            End If
        Catch e As Exception
            ' The original exception is wrapped, so callers see only the generic Exception type
            ' with the original text. The Finally block also runs on the early Exit Sub after a
            ' failed GetAll.
            Throw New Exception(e.ToString)
        Finally
            oUsers = Nothing
            oSelectSID = Nothing
            oSelect = Nothing
        End Try
    End Sub
    '函数说明：用于取出树中选择部门的id
    Private Function GetTvNodeId() As String
        Dim strarr() As String
        Dim sId As String
        Dim i As Integer
        Dim oNode As New Microsoft.Web.UI.WebControls.TreeNode
        ' The walk starts from the top-level node named by the first segment of the path.
        oNode = tvTreeView.Nodes.Item(CInt(tvTreeView.SelectedNodeIndex.Split("."c)(0)))
        ' SelectedNodeIndex is a dotted path such as "0.2.1", which leads to
        ' Nodes(0).Nodes(2).Nodes(1). The first segment picks the top-level node the walk starts
        ' from.
        strarr = tvTreeView.SelectedNodeIndex.Split("."c)
        If UBound(strarr) > 0 Then
            For i = 1 To UBound(strarr)
                oNode = oNode.Nodes.Item(CInt(strarr(i)))
            Next
        End If
        ' Node IDs are "T" followed by the department id, as set in showTree, so "T15" returns
        ' "15".
        sId = oNode.ID.Substring(1)
        Return sId
    End Function
    ''' <summary>
    ''' Searches every level of the tree depth-first for a node whose ID is "T" plus sId. It returns
    ''' True at the first match, and False for an empty collection.
    ''' </summary>
    Private Function IsDeptInTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByVal sId As String) As Boolean
        Dim i As Integer
        For i = 0 To nodes.Count - 1
            If nodes.Item(i).ID = "T" & sId Then Return True
            If IsDeptInTree(nodes.Item(i).Nodes, sId) Then Return True
        Next
        Return False
    End Function
    '函数说明：设置datagrid
    Private Sub setGrd(ByVal dv As DataView)
        With grd
            .Width = System.Web.UI.WebControls.Unit.Parse("98%")
            .CellPadding = 0
            .CellSpacing = 0
            .HeaderStyle.BackColor = System.Drawing.Color.FromName("#c9d7e4")
            .HeaderStyle.Height = System.Web.UI.WebControls.Unit.Parse("24px")
            .DataSource = dv
            ' The handler is attached before DataBind so that it fires for every item that is
            ' bound.
            AddHandler .ItemDataBound, AddressOf grid_itemDataBound
            ' Any click inside the grid runs the client-side GetSelectUsers.
            .Attributes.Add("onclick", "GetSelectUsers()")
            .DataBind()
        End With
    End Sub
    '函数说明：datagrid的数据绑定处理
    Private Sub grid_itemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Every item, including the header, has its id cell hidden. The id stays in the markup for
        ' client script and for Page_PreRender, which reads the id cell's Text.
        e.Item.Cells(CType(Enum_tableCol.col_id, Integer)).Style.Add("display", "none")
    End Sub

#Region "树开始"
    ''' <summary>
    ''' The first argument to GetAll is -1 when isAllowOuter is set and 0 otherwise, and rootDeptId
    ''' limits the result. Each department becomes a hash entry keyed "T" plus its id and linked to
    ''' "T" plus its superId. Only the children of key "T0" are drawn as top-level nodes.
    ''' </summary>
    Private Sub BuildTree()
        Dim oDepts As ESSa10.ESDepts = New ESSa10.ESDeptsClass()
        Dim oHash As New Hashtable
        Dim s As String
        Dim ss() As String
        Dim i As Integer
        Try
            oDepts.conn(thisConn.m_state)
            If CBool(ViewState("isAllowOuter")) Then '公司内/外部人员都选择
                If oDepts.GetAll(CType(-1, Short), CStr(ViewState("rootDeptId"))) = False Then
                    errWindow.errDebug(Me, CStr(oDepts.errNumber), oDepts.errDescription, True)
                    Exit Sub
                End If
            Else
                If oDepts.GetAll(CType(0, Short), CStr(ViewState("rootDeptId"))) = False Then
                    errWindow.errDebug(Me, CStr(oDepts.errNumber), oDepts.errDescription, True)
                    Exit Sub
                End If
            End If
            ' An empty result leaves the tree empty and raises no error.
            If oDepts.Count = 0 Then
                Exit Sub
            End If
            Dim oDept As ESSa10.ESDept
            For i = 1 To oDepts.Count
                oDept = oDepts.Item(i)
                BuildData(oHash, "T" & oDept.Id, "T" & oDept.superId, oDept.Name)
                oDept = Nothing
            Next
            Dim oValue As nodeValue = CType(oHash("T0"), nodeValue)
            ss = oValue.children
            For Each s In ss
                showTree(tvTreeView.Nodes, oHash, s)
            Next
        Catch e As Exception
            Throw New Exception(e.ToString)
        Finally
            oDepts = Nothing
        End Try
    End Sub
    REM --树状结构数据组一个节点
    Public Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure
    ''' <summary>
    ''' Makes sure entries exist for both the child key and the parent key. empty and empty2 stay
    ''' True when a key already existed. A parent can appear first as an empty placeholder and get
    ''' its text when its own row arrives. For example, if 5 under 2 is read before 2 under 0, "T2"
    ''' first holds only the child "T5", and the later row fills in its text and links it under
    ''' "T0".
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim empty As Boolean = True '表示Child节点是否是空节点。False表示是实节点，即顶级，直接放到Tree控件上
        Dim empty2 As Boolean = True '表示Parent节点是否是空节点。False表示是实节点，即顶级，直接放到Tree控件上
        If Not oHash.ContainsKey(sKey) Then
            Dim oNodeValue As nodeValue
            oHash.Add(sKey, oNodeValue)
            empty = False
        End If
        If Not oHash.ContainsKey(sFKey) Then
            Dim oNodeValue As nodeValue
            oHash.Add(sFKey, oNodeValue)
            empty2 = False
        End If
        ' When both keys were already in the table and the child already has its own record, the
        ' call returns without setting text, parent or a child link.
        If empty And empty2 AndAlso CType(oHash(sKey), nodeValue).parent IsNot Nothing Then
            Return
        End If
        Dim oValue2 As nodeValue = CType(oHash(sKey), nodeValue)
        oValue2.parent = sFKey
        oValue2.text = sText
        Dim oValue1 As nodeValue = CType(oHash(sFKey), nodeValue)
        ' Each new child grows the array by one, and the first child creates an array of length 1.
        If oValue1.children Is Nothing Then
            ReDim oValue1.children(0)
        Else
            ReDim Preserve oValue1.children(UBound(oValue1.children) + 1)
        End If
        oValue1.children(UBound(oValue1.children)) = sKey
        ' Both modified copies must be stored back, or the changes to the structure copies would
        ' be lost.
        oHash(sKey) = oValue2
        oHash(sFKey) = oValue1
    End Sub
    ''' <summary>
    ''' Adds one tree node for oRootKey and then recurses into its children in the order they were
    ''' inserted. The node ID is the hash key, which GetTvNodeId and IsDeptInTree depend on. A key
    ''' with no hash entry is skipped.
    ''' </summary>
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        If Not oNodes.ContainsKey(oRootKey) Then Return
        Dim oTreeNode As New Microsoft.Web.UI.WebControls.TreeNode()
        Dim oValue As nodeValue = CType(oNodes(oRootKey), nodeValue)
        oTreeNode.Expanded = True
        oTreeNode.Text = oValue.text
        oTreeNode.ID = oRootKey
        oTreeNode.ImageUrl = "../images/dept.jpg"


        ' A node is pre-checked when its department name, not its id, appears in the
        ' comma-separated ViewState("dept") list.
        If ViewState("dept") <> "" Then
            If InStr("," & ViewState("dept") & ",", "," & oValue.text & ",") > 0 Then
                oTreeNode.Checked = True
            End If
        End If

        nodes.Add(oTreeNode)
        If oValue.children Is Nothing Then
            oTreeNode.Type = "leaf"
        Else
            oTreeNode.Type = "nonLeaf"
            Dim s As String
            Dim ss() As String = oValue.children
            For Each s In ss
                showTree(oTreeNode.Nodes, oNodes, s)
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs after the postback events and sets each row's checkbox from the hidden fields posted in
    ''' this request. It expects the checkbox to be the second control in the first cell.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim i As Integer
        Dim sSelectedUser As String = hidIds.Value
        Dim bHaveBuiltin As Boolean

        For i = 0 To grd.Items.Count - 1
            bHaveBuiltin = False
            With grd.Items(i)
                ' Built-in users are checked and locked. Other rows are unchecked here, but the
                ' next block checks them again if they are in hidIds.
                If hidbuiltInIds.Value <> "" Then
                    If InStr("," & hidbuiltInIds.Value & ",", "," & .Cells(CType(Enum_tableCol.col_id, Integer)).Text & ",") > 0 Then
                        CType(.Cells(CType(Enum_tableCol.col_checked, Integer)).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True
                        CType(.Cells(CType(Enum_tableCol.col_checked, Integer)).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Disabled = True
                        bHaveBuiltin = True
                    Else
                        CType(.Cells(CType(Enum_tableCol.col_checked, Integer)).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = False
                    End If
                End If
                ' A selected row is checked and stays enabled only when isShowChecked is true, and
                ' built-in rows stay locked. For example, with builtInIds "2", hidIds "2,4" and
                ' isShowChecked "1", row 2 ends up checked and disabled while row 4 ends up
                ' checked and enabled.
                If InStr("," & sSelectedUser & ",", "," & .Cells(CType(Enum_tableCol.col_id, Integer)).Text & ",") > 0 Then
                    CType(.Cells(CType(Enum_tableCol.col_checked, Integer)).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True
                    If Not bHaveBuiltin Then
                        CType(.Cells(CType(Enum_tableCol.col_checked, Integer)).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Disabled = Not ViewState("isShowChecked")
                    End If
                Else
                    CType(.Cells(CType(Enum_tableCol.col_checked, Integer)).Controls(1), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = False
                End If
            End With
        Next
    End Sub
End Class
