' Code-behind for a role edit page that loads a role, shows its department restriction tree,
' superior-role settings and member users, and saves them together. On first load it reads the
' role from the query string, fills the superior-role list, builds the department tree and then
' fills the form. Postbacks only reapply control enabling and rebuild the member grid from the
' hidden user list posted by the client. Saving checks the input, collects the checked departments
' into page fields, then saves the role and its users on one accessor before committing.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ESCommon

Public Class sysRole
    Inherits ESBasePage
    ''' <summary>
    ''' Comma-separated IDs of checked tree nodes, still carrying the "T" prefix; filled by selDept
    ''' during valid() and read by btnOk_Click, so valid() must run first in the same request.
    ''' </summary>
    Private sDeptIds As String
    ''' <summary>
    ''' Comma-separated texts of checked tree nodes, in the same order as sDeptIds.
    ''' </summary>
    Private sDeptNames As String
    ''' <summary>
    ''' Set by selDept when at least one tree node is checked; valid() rejects a department
    ''' restriction without one.
    ''' </summary>
    Private hasDept As Boolean = False
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim con As ESSa10.ESHome
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        ' Binding is skipped when no resource manager exists, since bound expressions are assumed
        ' to read localized strings from it.
        If Not mRm Is Nothing Then Page.DataBind()

        If Not Page.IsPostBack Then

            ' InitData must run first: setSelUsers and showData both read the role id and name it
            ' places in ViewState.
            InitData()
            InitInfo()
            con = New ESSa10.ESHome
            con.conn(thisConn.m_state)
            ' Stored as 1 or 0 so client script can read the ConnectionAllowOuter flag.
            hidIsOuter.Value = IIf(con.AllowOuter, 1, 0)
            con = Nothing
            ' The tree has to exist before showData, because setCheckDept marks restricted
            ' departments by searching its nodes.
            BuildTree()
            showData()
        Else
            ' On postback the enabling of controls is recomputed from the posted radio states, and
            ' the member grid is rebuilt from hidAclUsers.
            setStyle()
            GetAclUsers()
        End If
    End Sub
    Private Sub InitData()

        ' A missing roleId or roleName becomes an empty string; an empty roleName is what marks
        ' the page as creating a new role.
        If Not Page.Request.QueryString("roleId") Is Nothing Then
            ViewState("roleId") = Page.Request.QueryString("roleId")
        Else
            ViewState("roleId") = ""
        End If
        If Not Page.Request.QueryString("roleName") Is Nothing Then
            ViewState("roleName") = Server.UrlDecode(Page.Request.QueryString("roleName"))
        Else
            ViewState("roleName") = ""
        End If
    End Sub
    Private Sub InitInfo()

        setStyle()
        setSelUsers()
    End Sub
    ''' <summary>
    ''' Superior-role controls are enabled only while rdoRoleSuper is checked; the department text
    ''' box and its button then follow rdotxtDept, and the tree follows rdoCheckDept. A built-in
    ''' role keeps rdoRoleSuper disabled.
    ''' </summary>
    Private Sub setStyle()
        Dim IsChk As Boolean
        IsChk = rdoRoleSuper.Checked
        selRoles.Disabled = Not IsChk
        If IsChk = False Then
            pnlAnd.Attributes.Add("disabled", "disabled")
        Else
            pnlAnd.Attributes.Remove("disabled")
        End If
        txtDept.Disabled = Not IsChk
        IsChk = rdotxtDept.Checked
        txtDept.Disabled = Not IsChk
        btnSelDept.Disabled = Not IsChk
        If hidBuiltIn.Value = "1" Then

            rdoRoleSuper.Enabled = False
        End If
        tvDept.Enabled = rdoCheckDept.Checked
    End Sub
    Private Sub setSelUsers()
        Dim con As ESSa10.ESRoles
        Dim oRole As ESSa10.ESRole
        Dim i As Integer
        Dim item As ListItem

        con = New ESSa10.ESRoles
        Try
            con.conn(thisConn.m_state)
            ' GetAll(False) fills a 1-based collection, so the loop runs from 1 to Count.
            If Not (con.GetAll(False)) Then
                errWindow.errDebug(Me, con.errNumber, con.errDescription, True)
                Exit Sub
            End If
            If con.Count = 0 Then Exit Sub
            For i = 1 To con.Count()
                oRole = con.Item(i)
                ' Offers only assignable, non-built-in roles, and never the role being edited, so
                ' a role cannot be its own superior.
                If oRole.CanAssign And oRole.BuiltIn = False And oRole.Name <> ViewState("roleName") Then

                    item = New ListItem()
                    item.Text = oRole.Name
                    item.Value = oRole.Id

                    selRoles.Items.Add(item)
                End If
                oRole = Nothing
            Next
        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
        Finally
            con = Nothing
        End Try

    End Sub
    Private Sub showData()
        Dim oRole As ESSa10.ESRole

        oRole = New ESSa10.ESRole
        Try

            ' Only an existing role (non-empty name) is loaded; for a new role the form stays
            ' blank and only the member grid is built.
            If ViewState("roleName") <> "" Then
                oRole.conn(thisConn.m_state)
                ' Loads by id with selector 1, whereas btnOk_Click reloads the same role by name
                ' with selector 2.
                If oRole.GetOne(1, ViewState("roleId"), False) = False Then
                    errWindow.errDebug(Me, oRole.errNumber, oRole.errDescription, True)
                    Exit Sub
                Else
                    ' For the Everyone role the add and delete member buttons are disabled.
                    If ViewState("roleName") = "Everyone" Then
                        btnAdd.Disabled = True
                        btnDel.Disabled = True
                    Else
                        btnAdd.Disabled = False
                        btnDel.Disabled = False
                    End If
                    With oRole
                        txtName.Value = .Name
                        txtDesc.Value = .description

                        ' RestrictDept equal to 1 means the role is limited to listed departments,
                        ' whose IDs are then checked in the tree; any other value means all
                        ' departments.
                        If .RestrictDept <> 1 Then
                            Me.rdoAllDept.Checked = True
                            tvDept.Enabled = False

                        Else
                            Me.rdoCheckDept.Checked = True
                            setCheckDept(.restrictDeptIds)
                        End If

                        ' A built-in role locks name and description and returns before the
                        ' superior fields are read, so those controls keep their defaults.
                        If .BuiltIn Then
                            hidBuiltIn.Value = "1"
                            txtName.Disabled = True
                            txtDesc.Disabled = True
                            rdoRoleSuper.Enabled = True
                            setStyle()
                            GetAclUsers()
                            Exit Sub
                        End If
                        rdoNoSuper.Checked = Not .HasSuperRole
                        rdoRoleSuper.Checked = .HasSuperRole
                        If .HasSuperRole Then
                            selRoles.Value = .SuperRoleId
                        End If
                        ' SuperDeptType maps 0 to any department, 1 to the same department and 2
                        ' to one named department, whose name and ID are then shown.
                        rdoAnyDept.Checked = (.SuperDeptType = 0)
                        rdoSameDept.Checked = (.SuperDeptType = 1)
                        rdotxtDept.Checked = (.SuperDeptType = 2)
                        If .SuperDeptType = 2 Then
                            txtDept.Value = .SuperDeptName
                            hidDeptIds.Value = .SuperDeptId
                        End If
                        setStyle()
                    End With
                End If

            End If
            GetAclUsers()

        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
        Finally
            oRole = Nothing
        End Try
    End Sub
    Private Sub GetAclUsers()
        Dim obj As ESSa10.ESUsers
        Dim lId As Integer
        Dim [cstr] As String
        Dim dv As DataView
        Dim i As Integer
        Dim dr As DataRow
        Dim strBuiltIn As String
        Dim dt As DataTable
        Dim script As String
        Dim oUser As ESSa10.ESUser

        ' An empty role id becomes 0, which skips loading role members below.
        If ViewState("roleId") = "" Then
            lId = 0
        Else
            lId = ViewState("roleId")
        End If

        obj = New ESSa10.ESUsers
        ' Wrapping the posted list in commas lets each id be matched exactly: list "3,12" becomes
        ' ",3,12," so user 1 (",1,") does not match inside ",12,".
        [cstr] = IIf(hidAclUsers.Value <> "", "," & hidAclUsers.Value & ",", "")
        Try
            obj.conn(thisConn.m_state)
            If [cstr] <> "" Then
                ' The literal value "null" loads no users, leaving an empty grid; any other list
                ' fetches those users and switches the client to state 2.
                If [cstr] = ",null," Then
                Else
                    obj.GetAllInUsers(hidAclUsers.Value, Nothing)
                End If
                script = "showState(2)"
                errWindow.innerScript(Me, script, "JavaScript", "showMsgClientScript", True, 1)
            ElseIf lId <> 0 Then
                obj.GetAllInRole(lId, "")
            End If

            dt = New DataTable()
            strBuiltIn = ""

            With dt
                ' Five generated columns: id, three with localized headers (name, login,
                ' department), and a BuiltIn flag of 1 or 0.
                .Columns.Add(New DataColumn("id", GetType(System.String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00321"), GetType(System.String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00630"), GetType(System.String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00328"), GetType(System.String)))
                .Columns.Add(New DataColumn("BuiltIn", GetType(System.String)))
            End With
            If obj.Count() > 0 Then
                For i = 1 To obj.Count()
                    oUser = obj.Item(i)
                    ' With no posted list every loaded user is shown; otherwise only users whose
                    ' id appears in the wrapped list.
                    If [cstr] = "" Or ([cstr] <> "" And InStr([cstr], "," & oUser.Id & ",") > 0) Then
                        dr = dt.NewRow
                        dr(0) = oUser.Id
                        dr(1) = oUser.Name
                        dr(2) = oUser.login
                        dr(3) = oUser.deptName
                        dr(4) = IIf(oUser.BuiltIn, 1, 0)
                        dt.Rows.Add(dr)
                        ' Only for a built-in role are built-in members collected into builtInIds;
                        ' the leading comma is dropped by Mid below, giving for example "2,5".
                        If oUser.BuiltIn And hidBuiltIn.Value = "1" Then
                            strBuiltIn = strBuiltIn & "," & oUser.Id
                        End If
                    End If
                    oUser = Nothing
                Next
            End If
            dv = New DataView(dt)
            builtInIds.Value = Mid(strBuiltIn, 2)
            With grd
                .Width = Unit.Parse("100%")
                .AutoGenerateColumns = True
                .CellPadding = 0
                .CellSpacing = 0
                .HeaderStyle.BackColor = Drawing.Color.FromName("#c9d7e4")
                .HeaderStyle.Height = Unit.Parse("24px")
                .DataSource = dv
                AddHandler .ItemDataBound, AddressOf grd_itemDataBound
                .DataBind()
            End With
        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
        Finally
            obj = Nothing
        End Try
    End Sub
    Private Sub grd_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Cell 0 holds a column declared outside the generated ones, so the five generated columns
        ' sit in cells 1 to 5: the id column at 1 and the BuiltIn flag at 5 are hidden.
        e.Item.Cells(0).Width = Unit.Parse("40px")
        e.Item.Cells(1).Style.Add("display", "none")
        ' The member checkbox is checked and locked for built-in users of a built-in role, and for
        ' each row with ItemIndex above 0 when the role is Everyone.
        If (hidBuiltIn.Value = "1" And e.Item.Cells(5).Text = "1") Or (e.Item.ItemIndex > 0 And ViewState("roleName") = "Everyone") Then
            CType(e.Item.Cells(0).Controls(1), HtmlInputCheckBox).Checked = True
            CType(e.Item.Cells(0).Controls(1), HtmlInputCheckBox).Disabled = True
        End If
        e.Item.Cells(5).Style.Add("display", "none")

    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim pub As ESCommon.DBPub
        Dim dba As ESCommon.IDBAccessor
        Dim oRole As ESSa10.ESRole
        Dim [cstr] As String
        Dim resp As String

        ' valid() also fills sDeptIds, sDeptNames and hasDept from the tree, which the restriction
        ' fields below depend on.
        If valid() = False Then Exit Sub

        pub = New DBPub
        oRole = New ESSa10.ESRole
        Try
            dba = pub.CreateDBA(thisConn.m_state)
            With oRole
                .conn(thisConn.m_state)
                If ViewState("roleName") <> "" Then
                    ' When editing, the existing role is loaded by name so Save updates it rather
                    ' than creating a new one.
                    If .GetOne(2, ViewState("roleName"), False) = False Then
                        errWindow.errDebug(Me, .errNumber, .errDescription, True)
                        Exit Sub
                    End If
                End If
                .Name = txtName.Value
                .description = txtDesc.Value
                If ViewState("roleName") = "" Then
                    .CreUid = thisConn.m_state.userId
                    .CreUName = thisConn.m_state.userName
                Else
                    .UpdUid = thisConn.m_state.userId
                    .UpdUName = thisConn.m_state.userName
                End If
                .RestrictDept = IIf(rdoCheckDept.Checked, 1, 0)
                If .RestrictDept Then
                    ' Tree node IDs carry a "T" prefix, stripped here: "T3,T12" is stored as
                    ' "3,12".
                    .restrictDeptIds = sDeptIds.Replace("T", "")
                    .RestrictDeptNames = sDeptNames
                End If

                .HasSuperRole = rdoRoleSuper.Checked
                If .HasSuperRole = True Then
                    .SuperRoleId = selRoles.Items(selRoles.SelectedIndex).Value
                    .SuperRoleName = selRoles.Items(selRoles.SelectedIndex).Text
                    ' Switch returns the code of the first checked radio: 0 any department, 1 same
                    ' department, 2 a named department.
                    .SuperDeptType = Switch(rdoAnyDept.Checked, 0, rdoSameDept.Checked, 1, rdotxtDept.Checked, 2)
                    If .SuperDeptType = 2 Then
                        ' An empty hidden department id is stored as 0.
                        If hidDeptIds.Value = "" Then
                            .SuperDeptId = 0
                        Else
                            .SuperDeptId = hidDeptIds.Value
                        End If
                    End If
                Else
                    ' Without a superior role all superior fields are reset, so stale values are
                    ' not kept.
                    .SuperRoleId = 0
                    .SuperRoleName = ""
                    .SuperDeptType = 0
                    .SuperDeptId = 0
                End If
                ' Uniqueness, save and member assignment run in this order on the same accessor;
                ' any failure exits before CommitTrans, so nothing is committed.
                If .checkUnique(resp) = False Then
                    errWindow.errDebug(Me, -3001, resp, True)
                    Exit Sub
                End If
                If .Save(dba) = False Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    Exit Sub
                End If

                If .SetUsers(dba, GetUsers()) = False Then
                    errWindow.errDebug(Me, .errNumber, .errDescription, True)
                    Exit Sub
                End If
                dba.CommitTrans()
            End With
            ' The parent window's setRoleAfter is called so the dialog host can react;
            ' btnCancel_Click sends the same call.
            Page.Response.Write("<script>window.parent.setRoleAfter(true);</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
            Exit Sub
        Finally
            dba = Nothing
            oRole = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Member ids come from the hidden id cell of each grid row: rows for users 4 and 9 yield
    ''' ",4,9", returned as "4,9". An empty container or grid yields "", which is passed to
    ''' SetUsers.
    ''' </summary>
    Private Function GetUsers() As String
        Dim i As Integer
        Dim str As String
        If divAclUsers.Controls.Count = 0 Then
            GetUsers = ""
            Exit Function
        End If
        If grd.Items.Count = 0 Then
            GetUsers = ""
            Exit Function
        End If
        For i = 0 To grd.Items.Count - 1
            str = str & "," & grd.Items(i).Cells(1).Text
        Next
        GetUsers = Mid(str, 2)

    End Function

    Private Function valid() As Boolean

        If txtName.Value = "" Then
            errWindow.errDebug(Me, 683, mRm.GetString("S00683"), True)
            Return False
        End If

        ' Walks the whole tree once, so sDeptIds and hasDept are filled before the checks and
        ' before btnOk_Click uses them.
        selDept(tvDept.Nodes)

        If rdoCheckDept.Checked And hasDept = False Then
            errWindow.errDebug(Me, 1037, mRm.GetString("S01037"), True)
            ' showState(1) and showState(2) ask the client to show the section holding the invalid
            ' field.
            errWindow.innerScript(Me, "showState(1)", "JavaScript", "showMsgClientScript", True, 1)
            Return False
        End If

        If rdoRoleSuper.Checked And selRoles.Value = "" Then
            errWindow.errDebug(Me, -3001, mRm.GetString("S00683"), True)
            errWindow.innerScript(Me, "showState(2)", "JavaScript", "showMsgClientScript", True, 1)

            Return False
        End If

        If rdotxtDept.Checked = True And txtDept.Value = "" Then
            errWindow.errDebug(Me, -3001, mRm.GetString("S00684"), True)
            errWindow.innerScript(Me, "showState(2)", "JavaScript", "showMsgClientScript", True, 1)
            Return False
        End If
        Return True
    End Function
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Page.Response.Write("<script>window.parent.setRoleAfter(true);</script>")
    End Sub
    Private Sub setCheckDept(ByVal deptIds As String)
        Dim node As Microsoft.Web.UI.WebControls.TreeNode = New Microsoft.Web.UI.WebControls.TreeNode()
        ' Commas around the list give exact ID matching in searchTvDept.
        deptIds = "," & deptIds & ","
        searchTvDept((tvDept.Nodes), deptIds)

    End Sub
    Private Sub searchTvDept(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByVal deptIds As String)
        If nodes Is Nothing Then
            Exit Sub
        End If
        Dim i As Integer
        Dim j As Microsoft.Web.UI.WebControls.TreeNode
        Dim p As Microsoft.Web.UI.WebControls.TreeNode
        Dim deptId As String
        For i = 0 To nodes.Count - 1

            j = nodes.Item(i)
            ' The node ID "T12" becomes ",12,", and CLng normalizes the number before it is
            ' compared with the comma-wrapped list.
            deptId = "," & CStr(CLng(Replace(j.ID, "T", ""))) & ","
            If InStr((deptIds), deptId) > 0 Then
                j.Checked = True
                p = j
                ' Parents are expanded upward until the parent is no longer a TreeNode, which
                ' stops at the tree itself, so every checked node is visible.
                While p.Parent.GetType().Name = "TreeNode"
                    p.Parent.Expanded = True
                    p = p.Parent
                End While
            End If
            ' Recurses into every subtree whether or not the node matched, so nested restricted
            ' departments are found too.
            searchTvDept(j.Nodes, deptIds)

        Next
    End Sub
    Private Sub BuildTree()
        Dim obj As ESSa10.ESDepts
        Dim oHash As Hashtable
        Dim i As Integer
        Dim oDept As ESSa10.ESDept
        Dim nodeRoot As nodeValue
        Dim s As String

        obj = New ESSa10.ESDepts
        oHash = New Hashtable()
        Try
            obj.conn(thisConn.m_state)
            ' Departments are fetched under ViewState("rootDeptId"); each one is linked to its
            ' parent as "T" plus id, so top-level departments hang under the placeholder key "T0".
            If Not obj.GetAll(0, ViewState("rootDeptId")) Then
                errWindow.errDebug(Me, obj.errNumber, obj.errDescription, True)
                Exit Sub
            End If
            If obj.Count = 0 Then Exit Sub

            For i = 1 To obj.Count
                oDept = obj.Item(i)
                BuildData(oHash, "T" & oDept.Id, "T" & oDept.superId, oDept.Name)
                oDept = Nothing
            Next
            ' Only the children of "T0" are rendered as roots; each recursive showTree call adds
            ' its subtree.
            nodeRoot = oHash("T0")
            For Each s In nodeRoot.children
                showTree((tvDept.Nodes), oHash, s)
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            obj = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' nodeValue is a value type, so reading it from the hashtable gives a copy that must be
    ''' written back after changes.
    ''' </summary>
    Structure nodeValue
        Dim parent As String
        Dim children() As String
        Dim text As String
    End Structure
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim notKey As Boolean = True
        Dim notParentKey As Boolean = True

        Dim node As nodeValue
        Dim parentNode As nodeValue

        ' Missing entries are created as placeholders, so a child may be processed before its
        ' parent and the parent's text is filled in later.
        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, New nodeValue)
            notKey = False
        End If

        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, New nodeValue)
            notParentKey = False
        End If
        ' When both keys already existed and the node has a parent, it was already linked, and the
        ' return avoids adding it to the children twice.
        If notKey And notParentKey AndAlso CType(oHash(sKey), nodeValue).parent <> "" Then Exit Sub


        node = oHash(sKey)
        node.parent = sFKey
        node.text = sText
        parentNode = oHash(sFKey)
        If parentNode.children Is Nothing Then
            ' The children array grows by one per link: for depts 5 under 0 and 7 under 5,
            ' T0.children becomes {T5} and T5.children becomes {T7}.
            ReDim parentNode.children(0)
        Else
            ReDim Preserve parentNode.children(UBound(parentNode.children) + 1)
        End If
        parentNode.children(UBound(parentNode.children)) = sKey
        ' Both copies are stored back; without this the parent link and the new child entry would
        ' be lost.
        oHash(sKey) = node
        oHash(sFKey) = parentNode
    End Sub
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)

        Dim s As String
        Dim node As nodeValue

        If Not oNodes.ContainsKey(oRootKey) Then Exit Sub

        Dim item As Microsoft.Web.UI.WebControls.TreeNode = New Microsoft.Web.UI.WebControls.TreeNode()

        node = oNodes(oRootKey)
        item.CheckBox = True
        ' Only departments directly under "T0" start expanded.
        If node.parent = "T0" Then item.Expanded = True
        item.Text = node.text
        ' The node ID keeps the "T" key, so later code strips "T" to get the department id.
        item.ID = oRootKey

        ' A node is pre-checked when its numeric id appears in the comma-separated
        ' ViewState("dept") list.
        If ViewState("dept") <> "" AndAlso InStr("," & ViewState("dept") & ",", "," & oRootKey.Replace("T", "") & ",") > 0 Then
            item.Checked = True
        End If

        nodes.Add(item)
        ' Nodes without children are marked leaf and end the recursion; others recurse into each
        ' child key.
        If node.children Is Nothing Then
            item.Type = "leaf"
            Exit Sub
        End If
        item.Type = "nonLeaf"
        For Each s In node.children
            showTree(item.Nodes, oNodes, s)
        Next


    End Sub
    Private Sub selDept(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection)
        If nodes Is Nothing Then Exit Sub
        Dim i As Integer
        Dim j As Microsoft.Web.UI.WebControls.TreeNode
        For i = 0 To nodes.Count - 1
            j = nodes.Item(i)
            If j.Checked = True Then
                ' IDs and texts are appended comma-separated in depth-first order and still carry
                ' the "T" prefix.
                sDeptIds = sDeptIds & IIf(sDeptIds = "", j.ID, "," & j.ID)
                sDeptNames = sDeptNames & IIf(sDeptNames = "", j.Text, "," & j.Text)
                hasDept = True
            End If
            ' Recurses into every node, so checked descendants of unchecked parents are collected
            ' too.
            selDept(j.Nodes)
        Next
    End Sub
End Class
