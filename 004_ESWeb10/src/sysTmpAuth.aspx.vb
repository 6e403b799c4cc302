' Shows and edits the permission list for the rtId given in the query string. Each role or user is
' one row of an HTML table with permission checkboxes. On the first request Page_Load checks the
' session connection and copies the query values into ViewState. InitInfo then fills the
' drop-downs, and BuiltTree fills both trees and four field lists from the tables of that rtId,
' before BuiltGrid draws the table. BuiltTableHead and AddRowToTable emit cells in grd_col order,
' and rows come back in that order as "|"-joined text. linkSave_Click parses that text with
' GetAciFromTable, saves the whole list, then redraws the grid.
Imports System.Web.UI

Public Class sysTmpAuth
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' One tree entry in the BuildData hashtable: parent is the owning key, children the keys below
    ''' it in insertion order, text the shown label. As a structure, a value read from the hashtable
    ''' is a copy, so edits count only once stored back.
    ''' </summary>
    Public Structure nodeValue
        Public parent As String
        Public children() As String
        Public text As String
    End Structure

    ''' <summary>
    ''' Zero-based cell positions in each tbAcl row, 26 in all. BuiltTableHead and AddRowToTable
    ''' must add cells in exactly this order, and GetAciFromTable reads posted fields by these
    ''' indexes, so a column change touches all three together.
    ''' </summary>
    Private Enum grd_col
        col_authTypeDesc = 0
        col_roleName = 1
        col_DeptScope = 2
        col_DeptIds = 3
        col_DeptNames = 4
        col_Fill = 5
        col_c = 6
        col_u = 7
        col_d = 8
        col_Read = 9
        col_prt = 10
        col_saveLocal = 11
        col_Export = 12

        col_readScope = 13
        col_partInProc = 14
        col_fillBySub = 15
        col_fillBySuper = 16
        col_fldsEditable = 17
        col_fldsHidden = 18
        col_authId = 19
        col_roleId = 20
        col_SelfUpd = 21
        col_byFlds = 22
        col_expSpec = 23
        col_expDesc = 24
        col_authType = 25
    End Enum
    ''' <summary>
    ''' Chooses how addToRow renders a cell: plain encoded text, encoded text plus a department
    ''' picker button, or a checkbox.
    ''' </summary>
    Private Enum Fld_Type
        type_none = 0
        type_input = 1
        type_checkbox = 2
    End Enum

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setup runs only on the first request; later postbacks rely on the ViewState values
        ' stored during it.
        If Not IsPostBack Then

            If Not mRm Is Nothing Then
                Page.DataBind()
            End If

            ' Without a session connection nothing is initialised and only the error message is
            ' shown.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, CStr(3859), mRm.GetString("S00272"), True)
                Exit Sub
            End If

            ' InitInfo must run before BuiltGrid, because the hidIsOuter value it sets is written
            ' into the picker buttons BuiltGrid renders.
            InitData()

            InitInfo()

            BuiltGrid()
        End If
    End Sub

    Private Sub InitData()
        ' Missing query values are stored as empty strings, so later ViewState reads get a string;
        ' rtName arrives URL-encoded and is decoded before it is kept.
        If Not Request.QueryString("rtId") Is Nothing Then
            ViewState("rtId") = Request.QueryString("rtId")
        Else
            ViewState("rtId") = ""
        End If

        If Not Request.QueryString("rtName") Is Nothing Then
            ViewState("rtName") = Server.UrlDecode(Request.QueryString("rtName"))
        Else
            ViewState("rtName") = ""
        End If

        ' Copied into hidden fields so both values are also present in the rendered page.
        hidRtId.Value = ViewState("rtId")
        hidRtName.Value = ViewState("rtName")
    End Sub

    Private Sub InitInfo()
        ' selFld uses short action keys as option values, with visible text from the resource
        ' manager.
        addListToSelect(selFld, "none", mRm.GetString("S00800")) '无
        addListToSelect(selFld, "new", mRm.GetString("S00709")) '增加
        addListToSelect(selFld, "upd", mRm.GetString("S00216")) '更新 
        addListToSelect(selFld, "del", mRm.GetString("S00087")) '删除
        addListToSelect(selFld, "read", mRm.GetString("S00801")) '读取
        addListToSelect(selFld, "print", mRm.GetString("S00437")) '打印
        addListToSelect(selFld, "savelocal", mRm.GetString("S00802")) '另存本地'
        addListToSelect(selFld, "import", mRm.GetString("S00803")) '导出'
        selFld.SelectedIndex = 0

        ' selReadScope uses the numbers 0 to 4 as option values, passed on as text.
        addListToSelect(selReadScope, 0, mRm.GetString("S00433")) '全部
        addListToSelect(selReadScope, 1, mRm.GetString("S00804")) '自己创建的
        addListToSelect(selReadScope, 2, mRm.GetString("S00805")) '同一流程，此属性为另一范围的附加选择
        addListToSelect(selReadScope, 3, mRm.GetString("S00806")) '所在部门
        addListToSelect(selReadScope, 4, mRm.GetString("S00807")) '所在部门及其下属部门
        selReadScope.SelectedIndex = 0

        addListToSelect(selhideScope, "none", mRm.GetString("S00061")) '无
        addListToSelect(selhideScope, "sel", mRm.GetString("S00808")) '选定部分
        selhideScope.SelectedIndex = 0

        addListToSelect(selScope, "all", mRm.GetString("S00433")) '全部
        addListToSelect(selScope, "sel", mRm.GetString("S00808")) '选定部分


        selScope.SelectedIndex = 0

        ' Only the first tab is visible at first.
        tab2.Style.Add("display", "none")
        tab3.Style.Add("display", "none")

        ' AllowOuter is stored as "1" or "0" so addToRow can paste it straight in as the second
        ' argument of openDept.
        Dim oHome As New ESSa10.ESHome
        oHome.conn(thisConn.m_state)

        If oHome.AllowOuter Then
            hidIsOuter.Value = "1"
        Else
            hidIsOuter.Value = "0"
        End If
        oHome = Nothing
        BuiltTree()
    End Sub

    ''' <summary>
    ''' Appends one option; the value parameter is a String, so numeric arguments are converted at
    ''' the call.
    ''' </summary>
    Private Sub addListToSelect(ByVal name As HtmlControls.HtmlSelect, ByVal value As String, ByVal text As String)
        Dim li As New WebControls.ListItem
        With li
            .Value = value
            .Text = text
        End With
        name.Items.Add(li)
    End Sub

    ''' <summary>
    ''' Loads the list for ViewState("rtId") through ESTmp.GetAcl, then builds a fresh tbAcl table:
    ''' a header row, then one row per entry numbered from 1. Any exception is rethrown as a new
    ''' Exception carrying the original's full text, stack trace included.
    ''' </summary>
    Private Sub BuiltGrid()
        Dim Acl As ESCore.ESTmpAcl

        Dim Tmp As New ESCore.ESTmp
        Dim table As New HtmlControls.HtmlTable

        Try
            Tmp.conn(thisConn.m_state, Nothing)
            Tmp.GetAcl(ViewState("rtId"), Nothing)

            Acl = Tmp.Acl
            BuiltTableHead(table)

            If Acl.Count > 0 Then
                Dim i As Integer
                For i = 1 To Acl.Count()
                    Dim tmpAci As ESCore.ESTmpAci
                    tmpAci = Acl.item(i)
                    AddRowToTable(Acl.item(i), table, i)
                    tmpAci = Nothing
                Next i
            End If
            divAcl.Controls.Add(table)

            ' The header row is always present, so more than one row means at least one entry.
            ' Only then is a startup script registered to select row 1, the same row AddRowToTable
            ' highlights.
            If Not table.Rows.Count > 1 Then
                Exit Sub
            Else
                Dim strScript As String = "setCurruntRow(1);"
                errWindow.innerScript(Me, strScript, "JavaScript", "showMsgClientScript", True, 1)
            End If
        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        Finally
            Tmp = Nothing
            Acl = Nothing
            table = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Appends one cell to row; iRow is used only by the picker button and defaults to 1 for header
    ''' cells. Hidden cells stay in the markup with display:none, so their values remain readable in
    ''' the row.
    ''' </summary>
    Private Sub addToRow(ByRef row As HtmlControls.HtmlTableRow, ByVal text As String, Optional ByVal type As Fld_Type = Fld_Type.type_none, Optional ByVal hidden As Boolean = False, Optional ByVal iRow As Integer = 1)

        Dim cell As New HtmlControls.HtmlTableCell

        Try
            With cell
                Select Case type
                    Case Fld_Type.type_none
                        .InnerText = text
                    Case Fld_Type.type_input
                        ' Text is HTML-encoded before the button markup is added; for example iRow
                        ' 3 with hidIsOuter "0" gives onclick openDept(3,0).
                        .InnerHtml = Server.HtmlEncode(text) & "<input type='button' id='btn' value='...' onclick='openDept(" & iRow & "," & hidIsOuter.Value & ")'>"
                    Case Fld_Type.type_checkbox
                        ' The box is ticked when text equals "true" ignoring case, which matches
                        ' CStr of a Boolean True ("True").
                        .InnerHtml = "<input type='checkbox'  id='chk' " & IIf(text.ToLower = "true", "checked", "") & " >"
                End Select

                If hidden Then
                    .Style.Add("display", "none")
                End If
            End With

            row.Cells.Add(cell)
        Catch ex As Exception
            ex.ToString()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the id tbAcl and adds the header row; hidden columns get literal internal names as
    ''' labels since they are never displayed.
    ''' </summary>
    Private Sub BuiltTableHead(ByRef table As System.Web.UI.HtmlControls.HtmlTable)
        With table
            .ID = "tbAcl"
            .Width = "100%"
            .CellPadding = 0
            .CellSpacing = 0
        End With

        Dim tRow As New System.Web.UI.HtmlControls.HtmlTableRow

        tRow.Height = "24px"
        tRow.BgColor = "#c9d7e4"
        

        addToRow(tRow, mRm.GetString("S00809")) '角色/用户/组织
        addToRow(tRow, mRm.GetString("S00664")) '名称
        addToRow(tRow, "deptScope", , True) '部门范围
        addToRow(tRow, "deptIds", , True) '所属部门
        addToRow(tRow, mRm.GetString("S00810")) '所属部门名称
        addToRow(tRow, mRm.GetString("S00811"), , True) '全部人员
        addToRow(tRow, mRm.GetString("S00709")) '增加
        addToRow(tRow, mRm.GetString("S00216")) '更新
        addToRow(tRow, mRm.GetString("S00087")) '删除
        addToRow(tRow, mRm.GetString("S00801")) '读取
        addToRow(tRow, mRm.GetString("S00437")) '打印
        addToRow(tRow, mRm.GetString("S00802")) '另存本地'
        addToRow(tRow, mRm.GetString("S00803"))

        addToRow(tRow, "readScope", , True) '読取範囲
        addToRow(tRow, "partInProc", , True)
        addToRow(tRow, "fillBySub", , True)
        addToRow(tRow, "fillBySuper", , True)
        addToRow(tRow, "fldsEditable", , True)
        addToRow(tRow, "fldsHidden", , True)
        addToRow(tRow, "authId", , True)
        addToRow(tRow, "roleId", , True)
        addToRow(tRow, "selfupd", , True)
        addToRow(tRow, "byFlds", , True)
        addToRow(tRow, "expSpec", , True)
        addToRow(tRow, "expDesc", , True)
        addToRow(tRow, "authType", , True)

        table.Rows.Add(tRow)

    End Sub

    ''' <summary>
    ''' Renders one entry as a row whose cells follow grd_col; clicking it calls setCurruntRow with
    ''' its 1-based number.
    ''' </summary>
    Private Sub AddRowToTable(ByVal aci As ESCore.ESTmpAci, ByRef table As System.Web.UI.HtmlControls.HtmlTable, ByVal iRow As Integer)

        Dim tRow As New System.Web.UI.HtmlControls.HtmlTableRow
        tRow.Attributes.Add("onclick", "setCurruntRow(" & iRow & ")")

        If iRow = 1 Then
            tRow.Style.Add("background-color", "#fff5d7")
        End If

        With aci
            ' authType picks the type label, takes the name from roleName or userName, and gives
            ' only roles a picker button in the department cell.
            addToRow(tRow, IIf(.authType = ESCore.CESEnum_AuthType.estypAT_Role, mRm.GetString("S00770"), mRm.GetString("S00771"))) '角色/用户
            addToRow(tRow, IIf(.authType = ESCore.CESEnum_AuthType.estypAT_Role, .roleName, .userName)) '名称

            addToRow(tRow, CStr(.DeptScope), , True) '所属部门范围
            addToRow(tRow, .DeptIds, , True) '所属部门
            ' An empty DeptNames shows resource text S00772 instead.
            addToRow(tRow, IIf(.DeptNames = "", mRm.GetString("S00772"), .DeptNames), IIf(.authType = ESCore.CESEnum_AuthType.estypAT_Role, Fld_Type.type_input, Fld_Type.type_none), , iRow) '所属部门名称

            ' This hidden col_Fill value is not read back by GetAciFromTable.
            addToRow(tRow, CStr(.c Or .u Or .d), , True) '全部人员
            addToRow(tRow, CStr(.c), Fld_Type.type_checkbox) '增加
            addToRow(tRow, CStr(.u), Fld_Type.type_checkbox) '更新
            addToRow(tRow, CStr(.d), Fld_Type.type_checkbox) '删除
            addToRow(tRow, CStr(.r), Fld_Type.type_checkbox) '读取
            addToRow(tRow, CStr(.prt), Fld_Type.type_checkbox) '打印
            addToRow(tRow, CStr(.saveLocal), Fld_Type.type_checkbox) '另存本地
            addToRow(tRow, CStr(.export), Fld_Type.type_checkbox) '导出

            addToRow(tRow, CStr(.readScope), , True) '読取範囲
            addToRow(tRow, CStr(.partInProc), , True)
            addToRow(tRow, CStr(.fillBySub), , True)
            addToRow(tRow, CStr(.fillBySuper), , True)
            addToRow(tRow, .fldsEditable, , True)
            addToRow(tRow, .fldsHidden, , True)
            addToRow(tRow, CStr(.authId), , True) 'authId
            ' The one roleId column carries RoleId for roles and userId otherwise; GetAciFromTable
            ' splits it back by authType.
            addToRow(tRow, IIf(.authType = ESCore.CESEnum_AuthType.estypAT_Role, CStr(.RoleId), CStr(.userId)), , True) 'roleId
            addToRow(tRow, CStr(.SelfUpd), , True)
            addToRow(tRow, .byFlds, , True)
            addToRow(tRow, .expSpec, , True)
            addToRow(tRow, .expDesc, , True)
            addToRow(tRow, CStr(.authType), , True)
        End With

        table.Rows.Add(tRow)

    End Sub

    ''' <summary>
    ''' Builds a key tree from the tables ESxlTables.GetAll returns for rtId: tables keyed "T"+name
    ''' under root "All", fields keyed "F"+id under their table. For example, table Orders with
    ''' fields 5 and 6 gives All→[TOrders] and TOrders→[F5,F6]. String fields also go into selFld1
    ''' to selFld4 with the field id as value and "table.field" as text. Both tvTreeView and tv2 are
    ''' then filled from each child of All.
    ''' </summary>
    Private Sub BuiltTree()
        Dim ESxlTable As New ESCore.ESxlTables
        Dim i, j As Integer
        Dim oHash As New Hashtable
        Dim pKey As String
        Dim tmpVal As nodeValue
        Dim tmpChild As String()
        Dim tChild As String

        Try

            ESxlTable.connect(thisConn.m_state, Nothing)

            ' A failed load reports the component's own error number and text and leaves both
            ' trees empty.
            If Not ESxlTable.GetAll(ViewState("rtId"), Nothing) Then
                errWindow.errDebug(Me, CStr(ESxlTable.errNumber), ESxlTable.errDescription, True)
                Exit Sub
            End If

            ' With no tables the "All" entry is never created, and the code below would then loop
            ' over a Nothing children array.
            If ESxlTable.Count() = 0 Then
                Exit Sub
            End If

            For i = 1 To ESxlTable.Count
                With ESxlTable.item(i)
                    pKey = .Name
                    BuildData(oHash, "T" & pKey, "All", .Name)
                    For j = 1 To .Fields.Count()
                        With .Fields.item(j)
                            BuildData(oHash, "F" & CStr(.Id), "T" & pKey, .Name)
                            If .BaseType = ESCommon.CESEnum_BaseType.estpString Then
                                addListToSelect(selFld1, CStr(.Id), pKey & "." & .Name)
                                addListToSelect(selFld2, CStr(.Id), pKey & "." & .Name)
                                addListToSelect(selFld3, CStr(.Id), pKey & "." & .Name)
                                addListToSelect(selFld4, CStr(.Id), pKey & "." & .Name)
                            End If

                        End With
                    Next j
                End With
            Next i

            tmpVal = oHash("All")
            tmpChild = tmpVal.children
            For Each tChild In tmpChild
                showTree(tvTreeView.Nodes, oHash, tChild)
                showTree(tv2.Nodes, oHash, tChild)
            Next


        Catch ex As Exception
            Throw New System.Exception(ex.ToString)
        Finally
            ESxlTable = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Links sKey as a child of sFKey, first adding an empty entry for either key that is absent,
    ''' so the first call creates the root "All". When both keys already exist it returns unchanged,
    ''' so a repeated table name is not added to All twice. The parent's children array grows by one
    ''' element on each link.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim tmpVal As nodeValue
        Dim fTmpVal As nodeValue
        Dim bHasKey, bHasFkey As Boolean

        bHasKey = True
        bHasFkey = True

        If Not oHash.ContainsKey(sKey) Then
            oHash.Add(sKey, tmpVal)
            bHasKey = False
        End If

        If Not oHash.ContainsKey(sFKey) Then
            oHash.Add(sFKey, tmpVal)
            bHasFkey = False
        End If

        If bHasKey And bHasFkey Then
            Exit Sub
        End If

        tmpVal = oHash(sKey)
        tmpVal.parent = sFKey
        tmpVal.text = sText

        fTmpVal = oHash(sFKey)
        If fTmpVal.children Is Nothing Then
            ReDim fTmpVal.children(0)
        Else
            ReDim Preserve fTmpVal.children(UBound(fTmpVal.children) + 1)
        End If

        fTmpVal.children(UBound(fTmpVal.children)) = sKey

        ' Both edited structure copies must be written back, or the hashtable keeps its old
        ' values.
        oHash(sKey) = tmpVal
        oHash(sFKey) = fTmpVal
    End Sub

    ''' <summary>
    ''' Recursively adds oRootKey and all its descendants as checkbox nodes under nodes, using the
    ''' hash key as node ID; a key absent from the hashtable adds nothing.
    ''' </summary>
    Public Sub showTree(ByVal nodes As Microsoft.Web.UI.WebControls.TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        Dim tNode As Microsoft.Web.UI.WebControls.TreeNode
        Dim tmpVal As nodeValue
        Dim tChild As String

        If Not oNodes.ContainsKey(oRootKey) Then
            Exit Sub
        End If

        tNode = New Microsoft.Web.UI.WebControls.TreeNode
        tmpVal = oNodes(oRootKey)

        With tNode
            .CheckBox = True
            .Checked = False
            .Text = tmpVal.text
            .ID = oRootKey
            ' A node starts checked when its text is one item of the comma list in
            ' ViewState("dept"). Wrapping both sides in commas stops "B" from matching inside
            ' "A,BC".
            If ViewState("dept") <> "" AndAlso InStr("," & ViewState("dept") & ",", "," & tmpVal.text & ",") > 0 Then
                .Checked = True
            End If
        End With

        nodes.Add(tNode)

        ' Entries without children become leaf nodes and end the recursion.
        If tmpVal.children Is Nothing Then
            tNode.Type = "leaf"
            Exit Sub
        Else
            tNode.Type = "nonLeaf"
        End If


        For Each tChild In tmpVal.children
            showTree(tNode.Nodes, oNodes, tChild)
        Next
    End Sub

    ''' <summary>
    ''' Builds a new list from every non-empty posted line and passes it to SetAcl for rtId, so the
    ''' posted rows become the whole list; an empty hidData sends an empty list.
    ''' </summary>
    Private Sub linkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles linkSave.Click
        '客户端把 tbAcl 的每一行按 grd_col 的顺序用 "|" 连接，行与行之间换行，放在 hidData 里
        Dim Tmp As New ESCore.ESTmp
        Dim Acl As New ESCore.ESTmpAcl
        Dim sRow As String
        Try
            ' Removing CR first lets both CRLF and LF breaks split cleanly, and the empty check
            ' skips a trailing break.
            For Each sRow In Split(Replace(hidData.Value, vbCr, ""), vbLf)
                If sRow <> "" Then Acl.Add(GetAciFromTable(sRow))
            Next
            Tmp.conn(thisConn.m_state, Nothing)
            Tmp.Acl = Acl
            If Not Tmp.SetAcl(ViewState("rtId"), Nothing) Then
                errWindow.errDebug(Me, CStr(Tmp.errNumber), Tmp.errDescription, True)
            End If
        Catch ex As Exception
            ' Parsing or connection exceptions are reported as -3001 with the message; the grid
            ' below is redrawn either way from whatever GetAcl then returns.
            errWindow.errDebug(Me, CStr(-3001), ex.Message, True)
        Finally
            Tmp = Nothing
        End Try
        '回发时页面不重建权限表，这里按保存后的权限重建
        BuiltGrid()
    End Sub

    ''' <summary>
    ''' Turns one posted line into an entry by indexing its "|" fields with grd_col. A line with
    ''' fewer than 26 fields, or a flag text CBool cannot convert, throws, and linkSave_Click
    ''' reports the exception.
    ''' </summary>
    Private Function GetAciFromTable(ByVal s As String) As ESCore.ESTmpAci
        Dim a() As String
        Dim aci As New ESCore.ESTmpAci

        a = s.Split("|")

        With aci

            ' An empty authId becomes 0.
            .authId = IIf(a(sysTmpAuth.grd_col.col_authId) = "", 0, a(sysTmpAuth.grd_col.col_authId))

            .authType = a(sysTmpAuth.grd_col.col_authType)

            ' authType 1 moves the roleId and roleName columns into userId and userName and zeroes
            ' the role fields; any other value does the reverse.
            .RoleId = IIf(.authType <> 1, a(sysTmpAuth.grd_col.col_roleId), 0)
            .roleName = IIf(.authType <> 1, a(sysTmpAuth.grd_col.col_roleName), "")
            .userId = IIf(.authType = 1, a(sysTmpAuth.grd_col.col_roleId), 0)
            .userName = IIf(.authType = 1, a(sysTmpAuth.grd_col.col_roleName), "")

            .DeptIds = a(sysTmpAuth.grd_col.col_DeptIds)
            .DeptNames = a(sysTmpAuth.grd_col.col_DeptNames)
            ' DeptScope is recomputed as 1 when DeptIds is non-empty, else 0; its own column, like
            ' col_Fill and col_authTypeDesc, is ignored here.
            .DeptScope = IIf(a(sysTmpAuth.grd_col.col_DeptIds) <> "", 1, 0)

            .c = CBool(a(sysTmpAuth.grd_col.col_c))
            .u = CBool(a(sysTmpAuth.grd_col.col_u))
            .d = CBool(a(sysTmpAuth.grd_col.col_d))
            .r = CBool(a(sysTmpAuth.grd_col.col_Read))
            .prt = CBool(a(sysTmpAuth.grd_col.col_prt))
            .saveLocal = CBool(a(sysTmpAuth.grd_col.col_saveLocal))
            .export = CBool(a(sysTmpAuth.grd_col.col_Export))

            .partInProc = CBool(a(sysTmpAuth.grd_col.col_partInProc))
            .fillBySub = CBool(a(sysTmpAuth.grd_col.col_fillBySub))
            .fillBySuper = CBool(a(sysTmpAuth.grd_col.col_fillBySuper))
            ' readScope must be integer text, or CInt throws.
            .readScope = CInt(a(sysTmpAuth.grd_col.col_readScope))
            .fldsEditable = a(sysTmpAuth.grd_col.col_fldsEditable)
            .fldsHidden = a(sysTmpAuth.grd_col.col_fldsHidden)

            .SelfUpd = CBool(a(sysTmpAuth.grd_col.col_SelfUpd))

            .byFlds = a(sysTmpAuth.grd_col.col_byFlds)
            .expSpec = a(sysTmpAuth.grd_col.col_expSpec)
            .expDesc = a(sysTmpAuth.grd_col.col_expDesc)

        End With

        Return aci
    End Function
End Class
