' On first load, copies the query-string filters and the preselected users into view state and
' hidden fields, fills the mode and department lists, builds a checkbox tree of departments, and
' emits a script call that passes the initial names and ids as escaped JavaScript strings. SelDept
' reads the departments, buildTree links them in a Hashtable of nodeValue entries keyed by "T_"
' plus the id, and showTree walks that table recursively into tvTreeView. Changing cboDR rebuilds
' the selected-user list from the hidden comma-separated fields, then refills the tree with either
' departments or a flat list of roles.
Imports ESWeb10.errWindow

Public Class selUser1
    Inherits ESBasePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
            Exit Sub
        End If
        ' Binding runs on every request, postbacks included, before the first-load work.
        If Not mRm Is Nothing Then Me.Page.DataBind()

        Dim sText As String
        If Not IsPostBack Then
            InitData()
            SelDept()
            sText = "showUsersToList('" & JsStringEncode(CStr(Me.ViewState("userNames"))) & "','" & JsStringEncode(CStr(Me.ViewState("userIds"))) & "');"
            innerScript(Me, sText, "JavaScript", "showMsgClientScript", True, 1)
            Exit Sub
        End If
        If Session("conn") Is Nothing Then
            errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
            Exit Sub
        End If
    End Sub

    Private Shared Function JsStringEncode(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder(s.Length)
        For Each c As Char In s
            Dim code As Integer = AscW(c)
            If code < 32 OrElse c = "\"c OrElse c = "'"c OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "&"c OrElse code = &H2028 OrElse code = &H2029 Then
                sb.Append("\u").Append(code.ToString("x4"))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Sub InitData()
        Me.ViewState("ExceptCom") = Request.QueryString("ExceptCom")
        Me.ViewState("Roles") = Request.QueryString("Roles")
        Me.ViewState("Depts") = Request.QueryString("Depts")
        Me.ViewState("rtId") = Request.QueryString("rtId")
        Me.ViewState("userIds") = Request.QueryString("userIds")
        ' Only the names are URL-decoded; the ids are stored as given.
        Me.ViewState("userNames") = Server.UrlDecode(Request.QueryString("userNames"))
        ' The filters are copied into hidden inputs so that they reach the rendered page.
        Me.hidDepts.Value = Me.ViewState("Depts")
        Me.hidRoles.Value = Me.ViewState("Roles")
        Me.hidExceptCom.Value = Me.ViewState("ExceptCom")
        Me.hidrtId.Value = Me.ViewState("rtId")

        ' The order of these items matters: cboDR_SelectedIndexChanged treats index 0 as
        ' departments and index 1 as roles.
        Me.cboDR.Items.Add(New ListItem(mRm.GetString("S00604"), "Dept"))
        Me.cboDR.Items.Add(New ListItem(mRm.GetString("S00605"), "Role"))

        Me.cboDept.Items.Add(New ListItem(mRm.GetString("S00606"), "all"))
    End Sub

    ''' <summary>
    ''' Loads the departments allowed by the Depts filter, links them into a parent/child table, and
    ''' adds every subtree below the root to tvTreeView.
    ''' </summary>
    Private Sub SelDept()
        Dim i As Integer
        Dim oHash As New Hashtable
        Dim oESDepts As ESSa10.ESDepts
        Dim sRootId As String
        oESDepts = New ESSa10.ESDeptsClass
        Try
            ''conn
            oESDepts.conn(thisConn.m_state)

            oESDepts.GetAllInDepts(Me.ViewState("Depts"), Nothing)

            If oESDepts.Count = 0 Then Exit Sub

            Dim oESDept As ESSa10.ESDept
            For i = 1 To oESDepts.Count
                oESDept = oESDepts.Item(i)
                ' The root is the parent of the first department returned, so only departments
                ' reachable from that parent are displayed.
                If i = 1 Then sRootId = "T_" & oESDept.superId
                buildTree(oHash, "T_" & oESDept.Id, "T_" & oESDept.superId, oESDept.Name)
                oESDept = Nothing
            Next

            Dim oNode As New nodeValue
            oNode = CType(oHash.Item(sRootId), nodeValue)
            Dim sChildId As String
            For Each sChildId In oNode.children
                showTree(tvTreeView.Nodes, oHash, sChildId)
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oESDepts = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Records one parent-child link in oHash and adds an empty entry for either key when it is
    ''' absent. The link is skipped when the child already existed with a parent set, so a
    ''' department that is seen twice is attached only once.
    ''' </summary>
    Private Sub buildTree(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim b1 As Boolean = True
        Dim b2 As Boolean = True
        Dim oChildNode As nodeValue
        Dim oParentNode As nodeValue
        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, oChildNode)
            b1 = False
        End If
        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, oParentNode)
            b2 = False
        End If
        ' The empty Then branch leaves such a child untouched. For example, adding T_5 under T_1
        ' to an empty table gives T_5 the parent T_1 and its text, and gives T_1 the children
        ' {T_5}.
        If b1 AndAlso Not CType(oHash.Item(sKey), nodeValue).parent Is Nothing Then
        Else
            oChildNode = CType(oHash.Item(sKey), nodeValue)
            oChildNode.parent = sFKey
            oChildNode.text = sText
            oParentNode = CType(oHash.Item(sFKey), nodeValue)
            If oParentNode.children Is Nothing Then
                ' children stays Nothing until the first child arrives, and showTree relies on
                ' that to mark leaves.
                ReDim oParentNode.children(0)
            Else
                ReDim Preserve oParentNode.children(UBound(oParentNode.children) + 1)
            End If
            oParentNode.children(UBound(oParentNode.children)) = sKey
            ' nodeValue is a structure, so the locals hold copies and must be written back for the
            ' change to stick.
            oHash.Item(sKey) = oChildNode
            oHash.Item(sFKey) = oParentNode
        End If
    End Sub

    ''' <summary>
    ''' The value stored for each key: the parent key, the child keys in the order they were added,
    ''' and the display text.
    ''' </summary>
    Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure


    ''' <summary>
    ''' Recursively adds the node for oRootKey and all its descendants under nodes, each as an
    ''' expanded checkbox node whose ID is the T_-prefixed key. A node with no children is typed
    ''' "leaf" and any other "nonLeaf"; keys missing from the table are skipped.
    ''' </summary>
    Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        If Not oNodes.ContainsKey(oRootKey) Then Exit Sub
        Dim oTreeNode As New Microsoft.Web.UI.WebControls.TreeNode
        Dim oNode As New nodeValue
        oNode = oNodes.Item(oRootKey)
        oTreeNode.Text = oNode.text
        oTreeNode.ID = oRootKey
        oTreeNode.CheckBox = True
        oTreeNode.Expanded = True
        nodes.Add(oTreeNode)
        If oNode.children Is Nothing Then
            oTreeNode.Type = "leaf"
        Else
            oTreeNode.Type = "nonLeaf"
            Dim sChildKey As String
            For Each sChildKey In oNode.children
                showTree(oTreeNode.Nodes, oNodes, sChildKey)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Refills the department dropdown, then adds the roles allowed by the Roles filter as a flat
    ''' list of checkbox nodes with no hierarchy.
    ''' </summary>
    Private Sub SelRole()
        Dim i As Integer
        Dim oHash As New Hashtable
        Dim oESRoles As ESSa10.ESRoles
        Dim oTreeNode As Microsoft.Web.UI.WebControls.TreeNode
        oESRoles = New ESSa10.ESRolesClass
        Try
            ''conn
            BuildCboDept()
            oESRoles.conn(thisConn.m_state)

            oESRoles.GetAllInRoles(Me.ViewState("Roles"), Nothing, True)
            If oESRoles.Count = 0 Then Exit Sub

            Dim oESRole As ESSa10.ESRole
            For i = 1 To oESRoles.Count
                oESRole = oESRoles.Item(i)
                oTreeNode = New Microsoft.Web.UI.WebControls.TreeNode
                oTreeNode.ID = "T_" & oESRole.Id
                oTreeNode.Text = oESRole.Name
                oTreeNode.CheckBox = True
                oTreeNode.Expanded = True
                tvTreeView.Nodes.Add(oTreeNode)
                oESRole = Nothing
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oESRoles = Nothing
        End Try
    End Sub

    Private Sub BuildCboDept()
        Dim i As Integer
        Dim oESDepts As ESSa10.ESDepts
        oESDepts = New ESSa10.ESDeptsClass
        Try
            ''conn
            oESDepts.conn(thisConn.m_state)

            oESDepts.GetAllInDepts(Me.ViewState("Depts"), Nothing)

            If oESDepts.Count = 0 Then Exit Sub

            Dim oESDept As ESSa10.ESDept
            For i = 1 To oESDepts.Count
                oESDept = oESDepts.Item(i)
                ' Departments are deduplicated by name, so two departments that share a name
                ' appear once, with the id of the first.
                If Me.cboDept.Items.FindByText(oESDept.Name) Is Nothing Then
                    Me.cboDept.Items.Add(New ListItem(oESDept.Name, oESDept.Id))
                End If
                oESDept = Nothing
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            oESDepts = Nothing
        End Try
    End Sub

    Private Sub cboDR_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDR.SelectedIndexChanged
        ' Restores the chosen users from hidUsers and hidIds, which are parallel comma-separated
        ' lists paired by position; for example, "Ann,Bo" and "3,7" give Ann→3 and Bo→7. Both
        ' lists need at least as many items as the names list.
        lstSelUsers.Items.Clear()

        If hidUsers.Value <> "" Then
            Dim text As String = Trim(hidUsers.Value)
            Dim value As String = Trim(hidIds.Value)
            Dim texts() As String = text.Split(New Char() {","})
            Dim values() As String = value.Split(New Char() {","})
            Dim i As Integer

            For i = 0 To texts.Length - 1
                Me.lstSelUsers.Items.Add(New ListItem(texts(i), values(i)))
            Next
        End If

        ' The list is reset to the "all" entry, and the tree emptied, before they are refilled.
        cboDept.Items.Clear()
        tvTreeView.Nodes.Clear()
        Me.cboDept.Items.Add(New ListItem(mRm.GetString("S00606"), "all"))

        ' Index 0 shows the department tree with cboDept disabled, index 1 enables cboDept and
        ' shows roles, and any other index leaves the tree empty.
        If cboDR.SelectedIndex = 0 Then
            cboDept.Enabled = False
            SelDept()
        ElseIf cboDR.SelectedIndex = 1 Then
            cboDept.Enabled = True
            SelRole()
        Else
            cboDept.Enabled = False
        End If
    End Sub

    Private Sub cboDept_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDept.SelectedIndexChanged
        ' Each change of department sets the client onclick attribute to initTree.
        Me.cboDept.Attributes.Add("onclick", "initTree")
    End Sub

End Class
