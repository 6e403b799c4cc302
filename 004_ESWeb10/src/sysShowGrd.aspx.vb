Option Explicit On 

Imports System.Xml
Imports System.Text
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports ESBp10.FrmWork10
Imports ESSa10
Imports ESCommon
Imports ESBp10.App.Commission
Imports ESWeb10.publicCls
Imports ESBp10.App.Flow

Partial Public Class sysShowGrd
    Inherits ESWeb10.ESBasePage
    ''' <summary>
    ''' Grid appearance settings such as page size, colors, fonts and the alternate-row flag,
    ''' reloaded from Session("GridStyleStructure") at the start of every request by Page_Load. Both
    ''' grid builders, both row formatters, DataStyleSet and the unlock and clear-password scripts
    ''' read it, so it must be assigned before any of them runs.
    ''' </summary>
    Private thisstyle As ESWeb10.inc.styleInfo
    
    ''' <summary>
    ''' Makes the pager match ViewState. The label shows the 0-based CurrentPageIndex plus one, and
    ''' each pair (first/previous, next/last) is shown either as live buttons or as plain labels.
    ''' Example: index 0 of 3 pages shows "1", first/previous as labels and next/last as buttons;
    ''' with a single page all four are labels. It must run after PageCount is set, which both
    ''' builders and their error paths do.
    ''' </summary>
    Public Sub ShowButton()
        btnGo.Visible = True
        ' CurrentPageIndex may be held as a trimmed string from InitData; late-bound + still adds
        ' numerically, so "2" + 1 gives 3.
        lblCurPage.Text = ViewState("CurrentPageIndex") + 1 '当前页号
        lblPageNum.Text = ViewState("PageCount") '总页数
        If CDbl(lblCurPage.Text) = 1 Then 'is first page
            lblFirst.Visible = True
            lblPre.Visible = True
            btnFirst.Visible = False
            btnPre.Visible = False
        Else
            lblFirst.Visible = False
            lblPre.Visible = False
            btnFirst.Visible = True
            btnPre.Visible = True
        End If

        ' Compares the two label texts as strings, so the last page is detected when both read the
        ' same, e.g. "3" and "3".
        If lblCurPage.Text = lblPageNum.Text Then 'last page
            btnNext.Visible = False
            btnLast.Visible = False
            lblNext.Visible = True
            lblLast.Visible = True
        Else
            btnNext.Visible = True
            btnLast.Visible = True
            lblNext.Visible = False
            lblLast.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Sort handler. Clicking the column that is already sorted flips its direction; any other
    ''' column starts descending. Example: Name gives "Name  desc", Name again gives "Name  asc",
    ''' then Login gives "Login  desc". The combined string in ViewState("sDgridSortExp") becomes
    ''' the DataView.Sort on this rebuild and on every later one, and the current page index is
    ''' kept.
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim sDgridSortExp As String  '排列字段及方向
        If ViewState("sSortExpType") <> "" And ViewState("sSortExp") = e.SortExpression Then
            If ViewState("sSortExpType") = "desc" Then
                ViewState("sSortExpType") = "asc"
            ElseIf ViewState("sSortExpType") = "asc" Then
                ViewState("sSortExpType") = "desc"
            End If
        Else
            ' Also taken on the very first sort click, when no direction has been stored yet.
            ViewState("sSortExpType") = "desc"
        End If
        ViewState("sSortExp") = e.SortExpression
        sDgridSortExp = e.SortExpression & "  " & ViewState("sSortExpType")
        ViewState("sDgridSortExp") = sDgridSortExp
        ' Only the "dept" and "user" lists have a grid; any other t leaves the grid unbound.
        If (ViewState("t") = "dept") Then
            BuildGrdDepts(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
        ElseIf (ViewState("t") = "user") Then
            BuildGrdUsers(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
        End If

    End Sub


    ''' <summary>
    ''' Jump-to-page handler. The typed page is forced into the range 1 to PageCount and then turned
    ''' into the 0-based index. Example: with 4 pages, "9" becomes 4 and index 3, "0" becomes 1 and
    ''' index 0, and "abc" becomes 1.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' PageCount is absent only when no grid has been built for this page, e.g. when t was
        ' empty, so the box is just cleared.
        If ViewState("PageCount") Is Nothing Then
            txtCurPage.Text = ""
        Else
            If Not IsNumeric(txtCurPage.Text) Then
                ' The non-numeric fallback still passes through the range checks below.
                txtCurPage.Text = 1
            End If
            If CInt(txtCurPage.Text) > ViewState("PageCount") Then
                txtCurPage.Text = ViewState("PageCount")
            Else
                If CDbl(txtCurPage.Text) < 1 Then
                    txtCurPage.Text = 1
                End If
            End If
            ViewState("CurrentPageIndex") = CDbl(txtCurPage.Text) - 1
            If (ViewState("t") = "dept") Then
                BuildGrdDepts(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
            ElseIf (ViewState("t") = "user") Then
                BuildGrdUsers(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Handler for the first/pre/next/last buttons, driven by CommandArgument. It moves the page
    ''' number without its own bounds check. It relies on ShowButton hiding previous on page 1 and
    ''' next on the last page, and on the builders pulling an index past the last page back to the
    ''' last page. An unknown argument leaves the page unchanged and just rebuilds.
    ''' </summary>
    Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Select Case e.CommandArgument
            Case "first"
                lblCurPage.Text = 1
            Case "pre"
                lblCurPage.Text = CDbl(lblCurPage.Text) - 1
            Case "next"
                lblCurPage.Text = CDbl(lblCurPage.Text) + 1
            Case "last"
                lblCurPage.Text = ViewState("PageCount")
        End Select
        ViewState("CurrentPageIndex") = CDbl(lblCurPage.Text) - 1

        If (ViewState("t") = "dept") Then
            BuildGrdDepts(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
        ElseIf (ViewState("t") = "user") Then
            BuildGrdUsers(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
        End If

    End Sub

    ''' <summary>
    ''' On the first request the page reads the query string into ViewState and builds the grid. On
    ''' every postback it rebuilds the grid from the stored type, page and sort before the button,
    ''' sort and paging handlers run, since Load precedes postback events. Handlers that read
    ''' grd.Items therefore see freshly bound rows, and handlers that rebuild again bind a second
    ''' time in the same request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        thisstyle = CType(Session("GridStyleStructure"), ESWeb10.inc.styleInfo)

        If Not Page.IsPostBack Then
            ' Binding expressions in the markup are evaluated only on the first request and only
            ' when mRm is set.
            If Not mRm Is Nothing Then Page.DataBind()

            ' Without a connection in the session the page stops before InitData. ViewState("t")
            ' is then never set, so later postbacks build no grid.
            If Session("conn") Is Nothing Then
                errDebug(Me, "3859", mRm.GetString("S00272"), True)
                Exit Sub
            End If

            InitData()
            ' An empty t leaves the page without a grid and ViewState("PageCount") unset, which
            ' btnGo_Click checks for.
            If (ViewState("t") = "") Then Exit Sub
            If (ViewState("t") = "dept") Then
                BuildGrdDepts(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
            ElseIf (ViewState("t") = "user") Then
                BuildGrdUsers(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
            End If
        Else

            If (ViewState("t") = "dept") Then
                BuildGrdDepts(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
            ElseIf (ViewState("t") = "user") Then
                BuildGrdUsers(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only on the first request; after that the values live in ViewState. It copies the query
    ''' parameters into ViewState and hidden fields, storing absent ones as "". It hides buttons
    ''' that do not apply to the list type. It also takes the starting page and sort from Request
    ''' (query string or form), so a caller can reopen the list at a given page and sort.
    ''' </summary>
    Private Sub InitData()
        If Not Request.QueryString("t") Is Nothing Then
            ViewState("t") = Request.QueryString("t")
        Else
            ViewState("t") = ""
        End If
        If Not Request.QueryString("rootDeptId") Is Nothing Then
            ViewState("rootDeptId") = Request.QueryString("rootDeptId")
        Else
            ViewState("rootDeptId") = ""
        End If
        If Not Request.QueryString("rootDeptName") Is Nothing Then
            ViewState("rootDeptName") = Server.UrlDecode(Request.QueryString("rootDeptName"))
        Else
            ViewState("rootDeptName") = ""
        End If

        ' isOuter only goes to a hidden field; no server code here reads it back.
        If Not Request.QueryString("isOuter") Is Nothing Then
            hidIsOuter.Value = Request.QueryString("isOuter")
        Else
            hidIsOuter.Value = ""
        End If

        '写入隐藏域
        hidType.Value = ViewState("t")
        ' The hidden fields let client script read the list type and the root department.
        hidDeptName.Value = ViewState("rootDeptName")
        hidDeptId.Value = ViewState("rootDeptId")

        ' ButtonState later sets the display of the user buttons but never touches btnDeptAdmin,
        ' so it stays hidden on the user list.
        If ViewState("t") = "user" Then
            btnDeptAdmin.Style.Add("display", "none")
        End If
        ' DeptButtonState only ever hides buttons, so these user-only buttons never come back on
        ' the department list.
        If ViewState("t") = "dept" Then
            btnUnLock.Style.Add("display", "none")
            btnClearPwd.Style.Add("display", "none")
            btnHandOverJob.Style.Add("display", "none")
            btnHandOverJob.Style.Add("display", "none")
            btnHandOverDesign.Style.Add("display", "none")
        End If
        '获取当前页码和排序方式
        If Request("sSendDgridCurPage") <> "" And Request("sSendDgridCurPage") <> "undefined" Then
            ViewState("CurrentPageIndex") = Request("sSendDgridCurPage").Trim
        Else
            ViewState("CurrentPageIndex") = 0
        End If
        If Request("sSendDgridSortExp") <> "" And Request("sSendDgridSortExp") <> "undefined" Then
            ViewState("sDgridSortExp") = Request("sSendDgridSortExp").Trim
        Else
            ViewState("sDgridSortExp") = ""
        End If


    End Sub


    ''' <summary>
    ''' Builds the department list. It fetches the departments, copies the listable ones into a
    ''' DataTable, works out the page count, clamps the page index, binds the grid with the stored
    ''' sort, and then updates the pager, the buttons and the selected row. Example: 23 listed
    ''' departments with page size 10 give 3 pages. Any exception resets the pager to a single empty
    ''' page.
    ''' </summary>
    Private Sub BuildGrdDepts(ByVal sCurPage As String, ByVal sSorExp As String)
        Dim rowData As DataRow
        Dim dtb As New DataTable
        Dim i As Integer
        Dim m_deptsobj As New ESSa10.ESDeptsClass
        Dim m_deptobj As New ESSa10.ESDeptClass
        Dim m_ObjHome As New ESSa10.ESHomeClass
        Dim iCount As Integer
        iCount = 0
        Try
            ' Both objects are opened on the same connection state before any query.
            m_ObjHome.conn(thisConn.m_state)
            m_deptsobj.conn(thisConn.m_state)
            ' GetAll gets -1 as its first argument when AllowOuter is true and 0 otherwise;
            ' rootDeptId scopes both calls. A failed fetch reports the error and returns before
            ' the grid and pager are touched.
            If m_ObjHome.AllowOuter Then
                '真分部得到所有部门
                If Not m_deptsobj.GetAll(-1, ViewState("rootDeptId")) Then
                    errDebug(Me, m_deptsobj.errNumber, m_deptsobj.errDescription, True)
                    Exit Sub
                End If
            Else
                '取该分部
                If Not m_deptsobj.GetAll(0, ViewState("rootDeptId")) Then
                    errDebug(Me, m_deptsobj.errNumber, m_deptsobj.errDescription, True)
                    Exit Sub
                End If
            End If

            With dtb
                ' Column headers come from resource strings. Their order must match the row
                ' indexes below. Grid cell indexes run one higher than these column indexes, as
                ' Enum_DeptCol lists, so cells 4 and 5, hidden by grid_itemDataBound, hold isOuter
                ' and id.
                .Columns.Add(New DataColumn(mRm.GetString("S00687"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00662"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00716"), GetType(String)))
                .Columns.Add(New DataColumn("isOuter", GetType(String)))
                .Columns.Add(New DataColumn("id", GetType(String)))
            End With 'dtb

            Dim m, n As Integer
            If m_deptsobj.Count > 0 Then
                For m = 1 To m_deptsobj.Count
                    With m_deptsobj.Item(m)
                        ' Entries numbered "_out" or "_root" are skipped and not counted, so the
                        ' record count and the paging cover only listed departments.
                        If (.no <> "_out" And .no <> "_root") Then
                            rowData = dtb.NewRow()
                            rowData(0) = .no
                            rowData(1) = .Name
                            ' The literal yes/no text is written whatever the resource language
                            ' is.
                            rowData(2) = IIf(.isOrg, "是", "否")
                            rowData(3) = IIf(.IsOuter, 1, 0)
                            rowData(4) = .Id
                            dtb.Rows.Add(rowData)
                            iCount = iCount + 1
                        End If
                    End With
                Next

            End If

            '设置DATAGRID
            Dim dtgrd As System.Data.DataView
            dtgrd = New System.Data.DataView(dtb)
            Dim iPageSize As Integer
            iPageSize = thisstyle.pageSize

            lblRecordNum.Text = iCount
            ' Example: 23 rows with page size 10 give ceiling 2.3, which is 3 pages. With 0 rows
            ' Max keeps the count at 1, so the pager reads "1" of "1" and the index stays 0.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / iPageSize))
            ' Needed after deletions, or when a requested index exceeds the new page count,
            ' because a DataGrid refuses a CurrentPageIndex beyond its pages. Example: 3 pages and
            ' index 5 become index 2.
            If ViewState("CurrentPageIndex") >= ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If

            ' sCurPage is a by-value copy of the same index, so clamping ViewState alone would not
            ' change the value actually bound.
            If sCurPage >= ViewState("PageCount") Then
                sCurPage = ViewState("PageCount") - 1
            End If

            With grd
                ' Styles are applied first so that the per-item colors set after binding, and in
                ' the row handler, take precedence.
                DataStyleSet(grd)

                .CellPadding = 0
                .CellSpacing = 0
                .Width = System.Web.UI.WebControls.Unit.Parse("98%")

                .DataSource = dtgrd
                .PageSize = iPageSize
                .CurrentPageIndex = CInt(sCurPage)
                ' The row formatter is attached again each time this method runs.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                ' The sort is set on the view before DataBind, so the grid pages over sorted rows.
                ' An empty expression keeps the order in which rows were added.
                If .AllowSorting = True Then
                    dtgrd.Sort = sSorExp
                End If

                .DataBind()
                If .AllowSorting = True Then
                    ' Runs after DataBind, once the header row exists.
                    setGridHeaderText(grd, sSorExp)
                End If
            End With 'grd

            ' In alternate-row mode, even item indexes get turnColor1 and odd ones get turnColor2.
            ' This is set per item after binding, which overrides ItemStyle, and the row handler
            ' then adds no hover scripts.
            If (thisstyle.turnflag = "1") Then
                Dim lint As Integer
                For lint = 0 To grd.Items.Count - 1
                    If ((lint Mod 2) = 0) Then
                        grd.Items(lint).BackColor = Color.FromName(thisstyle.turnColor1)
                    Else
                        grd.Items(lint).BackColor = Color.FromName(thisstyle.turnColor2)
                    End If
                Next
            End If

            ' The pager and then the department buttons are set from the freshly bound state.
            ShowButton() '显示页面按钮
            DeptButtonState()

            ' SelectedIndex survives postbacks and is -1 when nothing is selected; the first row
            ' is picked whenever rows exist.
            If grd.SelectedIndex = -1 And grd.Items.Count > 0 Then
                grd.SelectedIndex = 0
            End If
            ' Example: selection 7 on a page that now has 3 rows falls back to row 0.
            If grd.SelectedIndex > grd.Items.Count - 1 Then '执行删除完毕后，检查当前行号
                grd.SelectedIndex = 0
            End If
        Catch err As System.Xml.XmlException
            ' The XML line number is reported as the error number. Both catch branches then reset
            ' the pager to a single empty page.
            errDebug(Me, err.LineNumber, err.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton() '显示页面按钮
        Catch ex As Exception
            errDebug(Me, -3001, ex.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton() '显示页面按钮
        Finally
            m_deptsobj = Nothing
            m_ObjHome = Nothing
        End Try
    End Sub

    '格式化dht列数据
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Per-row formatter for the department grid, called by DataBind for every item, including
        ' the header. Cells 4 and 5 (isOuter and id) are still rendered; they are only hidden with
        ' CSS.
        e.Item.Cells(0).Width = System.Web.UI.WebControls.Unit.Parse("40px")
        e.Item.Cells(4).Style.Add("display", "none")
        e.Item.Cells(5).Style.Add("display", "none")
        ' setRow gets the 1-based item index; the header has ItemIndex -1, so it gets setRow(0,
        ' ...).
        e.Item.Attributes.Add("onclick", "setRow(" & e.Item.ItemIndex + 1 & ",'" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "')")
        e.Item.Style.Add("cursor", "hand")
        Dim iCount As Integer
        iCount = e.Item.Cells.Count
        ' Every cell gets the item font size and color, and so does a LinkButton or HyperLink in
        ' its first control, because those controls carry their own style. DataGridLinkButton is
        ' the type a sortable header link has. Type names are matched case-insensitively.
        For i As Integer = 0 To iCount - 1
            Dim ltc As System.Web.UI.WebControls.TableCell
            ltc = e.Item.Cells(i)
            ltc.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
            ltc.Style.Add("color", thisstyle.HbgFontColor)
            If ltc.Controls.Count > 0 Then
                If (String.Compare(ltc.Controls(0).GetType.Name, "linkbutton", True) = 0 Or String.Compare(ltc.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0) Then
                    CType(ltc.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                    CType(ltc.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                ElseIf (String.Compare(ltc.Controls(0).GetType.Name, "HyperLink", True) = 0) Then
                    CType(ltc.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                    CType(ltc.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                End If
            End If
            ltc = Nothing

        Next

        ' Alternate-row mode stops here, so its rows get no hover scripts.
        If (thisstyle.turnflag = "1") Then   '只隔行变色
            Exit Sub 'turnflag=1
        End If

        ' Header and footer rows get no hover scripts.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            ' When the selected and hover colors differ, both scripts skip any row whose
            ' background equals the selected color, so hovering does not wipe the highlight set by
            ' setRow. When they match, that test cannot tell the selected row apart. Instead the
            ' server omits onmouseout for the row at the selected index, or row 0 if nothing is
            ' selected.
            If (thisstyle.thselBgColor.Trim()).ToLower() <> (thisstyle.thoverColor.Trim()).ToLower() Then
                e.Item.Attributes.Add("onmouseover", "if('" & thisstyle.thselBgColor.Trim.ToLower & "'!=this.style.backgroundColor){this.style.backgroundColor='" & thisstyle.thoverColor & "'}")
                e.Item.Attributes.Add("onmouseout", "if('" & thisstyle.thselBgColor.Trim.ToLower & "'!=this.style.backgroundColor){this.style.backgroundColor='" & thisstyle.thoutColor & "'}")
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & thisstyle.thoverColor & "'")
                Dim iIndex As Integer = grd.SelectedIndex
                If iIndex < 0 Then iIndex = 0
                If iIndex <> e.Item.ItemIndex Then
                    e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & thisstyle.HbgColor & "'")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only hides buttons when the grid is empty; it never shows them again.
    ''' </summary>
    Private Sub DeptButtonState()
        If grd.Items.Count = 0 Then
            btnProp.Style.Add("display", "none")
            btnDeptAdmin.Style.Add("display", "none")
            btnDelete.Style.Add("display", "none")
        End If
    End Sub

    ''' <summary>
    ''' Builds the user list with the same paging, sorting and styling steps as BuildGrdDepts. Every
    ''' returned user is listed. Afterwards the delete button is hidden for a built-in selected
    ''' user, and ButtonState sets the user buttons.
    ''' </summary>
    Private Sub BuildGrdUsers(ByVal sCurPage As String, ByVal sSorExp As String)
        Dim rowData As DataRow
        Dim dtb As New DataTable
        Dim i As Integer
        Dim y As ESSa10.CESType_FilterUser
        Dim m_usersobj As New ESSa10.ESUsersClass

        Try
            '初始化DataTable
            With dtb
                ' Grid cells run one higher than these columns, as Enum_UserCol lists. Cell 1
                ' holds the id, cell 2 the name and cell 5 the built-in marker, which delete,
                ' unlock and clear-password read.
                .Columns.Add(New DataColumn("id", GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00321"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00630"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00717"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00669"), GetType(String)))
                .Columns.Add(New DataColumn(mRm.GetString("S00456"), GetType(String)))
            End With 'dtb

            m_usersobj.conn(thisConn.m_state)

            ' The filter applies only when a root department is given; otherwise GetAll runs
            ' unfiltered. A non-numeric rootDeptId makes CInt throw, which the general catch turns
            ' into a single empty page.
            If ViewState("rootDeptId") <> "" Then
                y.deptId = CInt(ViewState("rootDeptId"))
                y.withSubDept = -1
                m_usersobj.setFilter(y)
            End If

            '取得所有用户
            If Not m_usersobj.GetAll() Then
                errDebug(Me, m_usersobj.errNumber, m_usersobj.errDescription, True)
                Exit Sub
            End If

            For i = 1 To m_usersobj.Count
                rowData = dtb.NewRow()
                With m_usersobj.Item(i)
                    rowData(0) = .Id
                    rowData(1) = CType(m_usersobj.Item(i), ESSa10.ESUser).Name
                    rowData(2) = .login
                    rowData(3) = .deptName
                    ' Each marker is either resource text or "". btnDelete_Click compares cell 5
                    ' with the same S00491 text.
                    rowData(4) = IIf(.BuiltIn = True, mRm.GetString("S00491"), "")
                    rowData(5) = IIf(.Locked = True, mRm.GetString("S00295"), "")
                End With 'User
                dtb.Rows.Add(rowData)
            Next 'i

            '设置DATAGRID
            Dim dtgrd As System.Data.DataView
            dtgrd = New System.Data.DataView(dtb)
            Dim iPageSize As Integer
            iPageSize = thisstyle.pageSize

            ' No rows are skipped here, so the record count equals the number of users returned.
            lblRecordNum.Text = m_usersobj.Count
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / iPageSize))
            If ViewState("CurrentPageIndex") >= ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If

            ' Same clamping as in BuildGrdDepts, for the same reason.
            If sCurPage >= ViewState("PageCount") Then
                sCurPage = ViewState("PageCount") - 1
            End If
            With grd
                DataStyleSet(grd)

                .CellPadding = 0
                .CellSpacing = 0
                .Width = System.Web.UI.WebControls.Unit.Parse("98%")

                .DataSource = dtgrd
                .PageSize = iPageSize
                .CurrentPageIndex = CInt(sCurPage)

                AddHandler .ItemDataBound, AddressOf grid_users_itemDataBound
                If .AllowSorting = True Then
                    dtgrd.Sort = sSorExp
                End If
                .DataBind()
                If .AllowSorting = True Then
                    setGridHeaderText(grd, sSorExp)
                End If
            End With 'grd

            If (thisstyle.turnflag = "1") Then  '隔行变色
                Dim lint As Integer
                For lint = 0 To grd.Items.Count - 1
                    If ((lint Mod 2) = 0) Then
                        grd.Items(lint).BackColor = Color.FromName(thisstyle.turnColor1)
                    Else
                        grd.Items(lint).BackColor = Color.FromName(thisstyle.turnColor2)
                    End If
                Next
            End If

            ShowButton() '显示页面按钮

            If grd.SelectedIndex = -1 And grd.Items.Count > 0 Then
                grd.SelectedIndex = 0
            End If
            If grd.SelectedIndex > grd.Items.Count - 1 Then '执行删除完毕后，检查当前行号
                grd.SelectedIndex = 0
            End If
            ' AndAlso keeps an empty grid from being indexed. ButtonState runs next and sets
            ' btnDelete's display again. Because a style added with Add replaces the earlier
            ' value, ButtonState's own test on cell 5 decides what renders.
            If grd.Items.Count > 0 AndAlso grd.Items(grd.SelectedIndex).Cells(5).Text = mRm.GetString("S00491") Then '如果是系统管理员用户不能删除（软件回收）
                btnDelete.Style.Add("display", "none")
            End If

            ButtonState()

        Catch err As System.Xml.XmlException
            errDebug(Me, err.LineNumber, err.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton() '显示页面按钮
        Catch ex As Exception
            errDebug(Me, -3001, ex.Message, True)
            lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton() '显示页面按钮
        Finally
            m_usersobj = Nothing
        End Try
    End Sub
    '格式化dht列数据
    Private Sub grid_users_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' Per-row formatter for the user grid. It hides cell 1, the user id. Clicking the
        ' signed-in user's row selects it and also hides the delete button in the browser.
        ' Example: with signed-in id 12, that happens on the row whose id cell reads "12".
        e.Item.Cells(0).Width = System.Web.UI.WebControls.Unit.Parse("40px")
        e.Item.Cells(1).Style.Add("display", "none")

        Dim strJs As String
        strJs = "setRow(" & e.Item.ItemIndex + 1 & ",'" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "');"
        If e.Item.Cells(1).Text = CStr(thisConn.m_state.userId) Then
            strJs = strJs & "document.getElementById('btnDelete').style.display='none';"
        End If
        e.Item.Attributes.Add("onclick", strJs)
        e.Item.Style.Add("cursor", "hand")

        Dim iCount As Integer
        iCount = e.Item.Cells.Count
        For i As Integer = 0 To iCount - 1
            Dim ltc As System.Web.UI.WebControls.TableCell
            ltc = e.Item.Cells(i)
            ltc.Style.Add("font-size", thisstyle.HbgFontSize.ToString)
            ltc.Style.Add("color", thisstyle.HbgFontColor)
            If ltc.Controls.Count > 0 Then
                If (String.Compare(ltc.Controls(0).GetType.Name, "linkbutton", True) = 0 Or String.Compare(ltc.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0) Then
                    CType(ltc.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                    CType(ltc.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                ElseIf (String.Compare(ltc.Controls(0).GetType.Name, "HyperLink", True) = 0) Then
                    CType(ltc.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                    CType(ltc.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                End If
            End If
            ltc = Nothing
        Next

        If (thisstyle.turnflag = "1") Then   '只隔行变色
            Exit Sub 'turnflag=1
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            If (thisstyle.thselBgColor.Trim()).ToLower() <> (thisstyle.thoverColor.Trim()).ToLower() Then
                e.Item.Attributes.Add("onmouseover", "if('" & thisstyle.thselBgColor.Trim.ToLower & "'!=this.style.backgroundColor){this.style.backgroundColor='" & thisstyle.thoverColor & "'}")
                e.Item.Attributes.Add("onmouseout", "if('" & thisstyle.thselBgColor.Trim.ToLower & "'!=this.style.backgroundColor){this.style.backgroundColor='" & thisstyle.thoutColor & "'}")
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & thisstyle.thoverColor & "'")
                Dim iIndex As Integer = grd.SelectedIndex
                If iIndex < 0 Then iIndex = 0
                If iIndex <> e.Item.ItemIndex Then
                    e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & thisstyle.HbgColor & "'")
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Sets the user buttons from the freshly bound grid. With no rows, all of them are hidden.
    ''' Otherwise all are shown, except that delete stays hidden when the selected row's cell 5
    ''' reads "是". This relies on BuildGrdUsers having just put SelectedIndex inside the rows.
    ''' </summary>
    Private Sub ButtonState()
        If grd.Items.Count = 0 Then
            btnProp.Style.Add("display", "none")
            btnDelete.Style.Add("display", "none")
            btnUnLock.Style.Add("display", "none")
            btnClearPwd.Style.Add("display", "none")
            btnHandOverJob.Style.Add("display", "none")
            btnHandOverDesign.Style.Add("display", "none")
        Else
            If grd.Items(grd.SelectedIndex).Cells(5).Text = "是" Then '如果是系统管理员用户不能删除（软件回收）
                btnDelete.Style.Add("display", "none")
            Else
                btnDelete.Style.Add("display", "")
            End If

            btnProp.Style.Add("display", "")
            btnUnLock.Style.Add("display", "")
            btnClearPwd.Style.Add("display", "")
            btnHandOverJob.Style.Add("display", "")
            btnHandOverDesign.Style.Add("display", "")
        End If


    End Sub
    ''设置DataGrid样式
    Sub DataStyleSet(ByVal g As System.Web.UI.WebControls.DataGrid)
        ' A flag equal to 1 turns a font option on, and any other value turns it off. setClrj and
        ' setHClrj equal to 1 center the text; otherwise it is left-aligned. A height that
        ' Unit.Parse rejects throws, and because this runs inside the builders' Try, that ends in
        ' their error path.
        With g
            '选定行
            .SelectedItemStyle.BackColor = Color.FromName(thisstyle.thselBgColor)

            '表头
            .HeaderStyle.BackColor = Color.FromName(thisstyle.thBgColor)
            .HeaderStyle.ForeColor = Color.FromName(thisstyle.thbgFontColor)
            .HeaderStyle.Font.Name = thisstyle.thbgFontName
            If thisstyle.setBold = 1 Then .HeaderStyle.Font.Bold = True Else .HeaderStyle.Font.Bold = False
            If thisstyle.setItalic = 1 Then .HeaderStyle.Font.Italic = True Else .HeaderStyle.Font.Italic = False
            If thisstyle.setOverline = 1 Then .HeaderStyle.Font.Overline = True Else .HeaderStyle.Font.Overline = False
            If thisstyle.setUnderline = 1 Then .HeaderStyle.Font.Underline = True Else .HeaderStyle.Font.Underline = False
            If thisstyle.setStrikeout = 1 Then .HeaderStyle.Font.Strikeout = True Else .HeaderStyle.Font.Strikeout = False
            .HeaderStyle.Height = System.Web.UI.WebControls.Unit.Parse(thisstyle.theight)
            If thisstyle.setClrj = 1 Then .HeaderStyle.HorizontalAlign = HorizontalAlign.Center Else .HeaderStyle.HorizontalAlign = HorizontalAlign.Left

            '表体
            .ItemStyle.BackColor = Color.FromName(thisstyle.HbgColor)
            .ItemStyle.ForeColor = Color.FromName(thisstyle.HbgFontColor)
            .ItemStyle.Font.Name = thisstyle.HbgFontName
            If thisstyle.setHBold = 1 Then .ItemStyle.Font.Bold = True Else .ItemStyle.Font.Bold = False
            If thisstyle.setHItalic = 1 Then .ItemStyle.Font.Italic = True Else .ItemStyle.Font.Italic = False
            If thisstyle.setHOverline = 1 Then .ItemStyle.Font.Overline = True Else .ItemStyle.Font.Overline = False
            If thisstyle.setHUnderline = 1 Then .ItemStyle.Font.Underline = True Else .ItemStyle.Font.Underline = False
            If thisstyle.setHStrikeout = 1 Then .ItemStyle.Font.Strikeout = True Else .ItemStyle.Font.Strikeout = False
            If thisstyle.setHClrj = 1 Then .ItemStyle.HorizontalAlign = HorizontalAlign.Center Else .ItemStyle.HorizontalAlign = HorizontalAlign.Left
            .ItemStyle.Height = System.Web.UI.WebControls.Unit.Parse(thisstyle.Htheight)
        End With 'g
    End Sub

    ''------y2000-02-28,部门直接删除，不作复制

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Delete works in two phases. While hidisDel is empty, the handler only works out what to
        ' delete and passes the lists to the client setDel script for confirmation. Once hidisDel
        ' is set, it deletes the ids in hidSelIds.
        Dim sSelIds As String = hidSelIds.Value
        Dim i As Integer
        Dim sScript As String
        Dim sresult As String
        If hidisDel.Value = "" Then
            '未确认删除，要求显示确认
            Dim m_vntInfo() As String
            Dim m_vntSplit() As String
            Dim m As Integer
            Dim sID, sName, sFailUserName As String
            If sSelIds <> "" Then
                ' In the confirm phase each entry is "id|name" and must contain the bar. Example:
                ' "12|Tom,15|Ann" gives "12,15" and "Tom,Ann", built with leading commas that
                ' Substring(1) strips.
                m_vntInfo = Split(sSelIds, ",")
                For m = 0 To UBound(m_vntInfo)
                    m_vntSplit = Split(m_vntInfo(m), "|")
                    sID = sID & "," & m_vntSplit(0)
                    sName = sName & "," & m_vntSplit(1)
                Next
                sID = sID.Substring(1)
                sName = sName.Substring(1)
            End If
            '对于用户-----
            If ViewState("t") = "user" And sID <> "" Then
                Dim sOkUserID, sOkUserName As String
                For m = 0 To grd.Items.Count - 1
                    If InStr("," & sID & ",", "," & grd.Items(m).Cells(1).Text & ",") > 0 Then
                        If grd.Items(m).Cells(5).Text = mRm.GetString("S00491") Then  'is "builtIn"
                            sFailUserName = sFailUserName & "," & grd.Items(m).Cells(2).Text
                        Else
                            sOkUserID = sOkUserID & "," & grd.Items(m).Cells(1).Text
                            sOkUserName = sOkUserName & "," & grd.Items(m).Cells(2).Text
                        End If
                    End If
                Next
                ' If every selected user was built-in, setDel receives empty id and name lists
                ' plus the failure names.
                If sOkUserID <> "" Then
                    sID = sOkUserID.Substring(1)
                    sName = sOkUserName.Substring(1)
                Else
                    sID = ""
                    sName = ""
                End If
                If sFailUserName <> "" Then sFailUserName = sFailUserName.Substring(1)
            End If
            '-----------------
            sScript = "setDel('" & System.Web.HttpUtility.JavaScriptStringEncode(sID) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(sName) & "','" & System.Web.HttpUtility.JavaScriptStringEncode(sFailUserName) & "')"
            ' Nothing is deleted in this phase.
            innerScript(Me, sScript, "javascript", "del", True, 0)
            Exit Sub
        End If

        '确认删除
        If ViewState("t") = "dept" Then
            Dim m_deptobj As New ESSa10.ESDeptClass
            Try
                m_deptobj.conn(thisConn.m_state)

                ''------y2000-02-28
                Dim m_sDeptIds() As String
                ' Splitting "" still yields one element, so an empty selection also takes the
                ' single-delete path.
                m_sDeptIds = sSelIds.Split(",")
                If m_sDeptIds.Length = 1 Then

                    ' A failure shows its description in an alert. Exit Try leaves only the Try
                    ' block, so the parent reload below runs after failures as well.
                    If Not m_deptobj.Delete(sSelIds, Nothing) Then
                        '显示删除确认
                        sresult = "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(m_deptobj.errDescription) & "');"
                        innerScript(Me, sresult, "JavaScript", "showMsgClientScript", True, 0)
                        Exit Try
                    End If

                Else
                    Dim sFailIds As String
                    ' For several ids, an outright failure is reported through errDebug. Otherwise
                    ' the non-empty f_setMinus result over the selected and failed ids is shown in
                    ' the S01003 message formatted by rmFunc.
                    If Not m_deptobj.Delete_n(sSelIds, sFailIds) Then
                        errDebug(Me, m_deptobj.errNumber, m_deptobj.errDescription, True)
                        Exit Try
                    Else
                        '有些部门可能删除不成功
                        Dim sFalseNames As String
                        sFalseNames = f_setMinus(sSelIds, sFailIds, ",")
                        If sFalseNames <> "" Then
                            sresult = "alert('" & System.Web.HttpUtility.JavaScriptStringEncode(rmFunc(mRm.GetString("S01003"), sFalseNames)) & "');"
                            innerScript(Me, sresult, "JavaScript", "showMsgClientScript", True, 0)
                        End If

                    End If
                End If
            Catch err As Exception
                errDebug(Me, -3001, err.Message, True)
            Finally
                m_deptobj = Nothing
            End Try


            ' Reloads the parent window's department settings page whether or not the deletion
            ' succeeded.
            sScript = "window.parent.location.href = '../sys/sysDeptsSet.aspx';"

            innerScript(Me, sScript, "JavaScript", "showMsgClientScript", True, 1)
        ElseIf ViewState("t") = "user" Then
            Dim m_userObj As New ESSa10.ESUserClass
            Dim bUserDelOk As Boolean = False
            Try
                m_userObj.conn(thisConn.m_state)
                ' The selected ids are deleted in one call; any failure leaves bUserDelOk false,
                ' so no redirect happens.
                If Not m_userObj.Delete_n(sSelIds, sresult) Then
                    errDebug(Me, m_userObj.errNumber, m_userObj.errDescription, True)
                    Exit Try
                End If
                bUserDelOk = True
            Catch ex As Exception
                errDebug(Me, -3001, ex.Message, True)
            Finally
                m_userObj = Nothing
            End Try


            '删除成功后才更新图标
            Dim sUrl As Object
            If bUserDelOk Then
                ' Page and sort are not passed on, so InitData reopens the list at index 0 with no
                ' sort. Response.Redirect ends the response here, so the line that clears
                ' hidSelIds runs only on a failure or on the department path.
                sUrl = "sysShowGrd.aspx?t=" & ViewState("t") & "&rootDeptId=" & ViewState("rootDeptId") & "&rootDeptName=" & Server.UrlEncode(CStr(ViewState("rootDeptName")))
                Response.Redirect(sUrl)
            End If
        End If
        hidSelIds.Value = ""
    End Sub


    Private Sub btnUnLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnLock.Click
        Dim iCurrRow As Integer
        ' hidCurruntRow must hold a 0-based row on the current page; empty means row 0. The id
        ' comes from cell 1 and must be numeric, because this conversion sits outside the Try. Ids
        ' of 0 or less are skipped.
        If hidCurruntRow.Value = "" Then
            iCurrRow = 0
        Else
            iCurrRow = CInt(hidCurruntRow.Value)
        End If
        grd.SelectedIndex = iCurrRow
        Dim iUserId As Integer
        iUserId = 0
        Dim m_usersobj As New ESSa10.ESUserClass
        iUserId = CInt(grd.Items(iCurrRow).Cells(1).Text)
        If iUserId > 0 Then
            Try
                m_usersobj.conn(thisConn.m_state)
                If Not m_usersobj.UnlockUser(iUserId) Then
                    errDebug(Me, m_usersobj.errNumber, m_usersobj.errDescription, True)
                    Exit Try
                Else
                    Dim sMsg As String
                    sMsg = mRm.GetString("S00718") 'unlock ok
                    ' The alert is written straight into the response, ahead of the page markup.
                    Response.Write("<script>alert('" & sMsg & "');</script>")
                End If
            Catch ex As Exception
                errDebug(Me, -3001, ex.Message, True)
            Finally
                m_usersobj = Nothing
            End Try
        End If

        Dim sScript As String
        ' Sends setRow the 1-based row so the browser highlights it again after the postback.
        sScript = "setRow('" & iCurrRow + 1 & "','" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "');"
        innerScript(Me, sScript, "JavaScript", "showMsgClientScript", True, 1)


        ' Rebuilding refreshes the locked marker. The SelectedIndex set above is kept unless it
        ' now lies beyond the rows.
        If ViewState("t") = "dept" Then
            BuildGrdDepts(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
        ElseIf (ViewState("t") = "user") Then
            BuildGrdUsers(ViewState("CurrentPageIndex"), ViewState("sDgridSortExp"))
        End If

    End Sub

    Private Sub btnClearPwd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearPwd.Click
        Dim iCurrRow As Integer
        ' Row selection and id lookup work as in btnUnLock_Click. No rebuild follows, because no
        ' grid column shows the password.
        If hidCurruntRow.Value = "" Then
            iCurrRow = 0
        Else
            iCurrRow = CInt(hidCurruntRow.Value)
        End If
        grd.SelectedIndex = iCurrRow

        Dim m_usersobj As New ESSa10.ESUserClass
        Dim iUserId As Integer
        iUserId = 0
        iUserId = CInt(grd.Items(iCurrRow).Cells(1).Text)
        If iUserId > 0 Then
            Try
                m_usersobj.conn(thisConn.m_state)
                If Not m_usersobj.ClearPwd(iUserId) Then
                    errDebug(Me, m_usersobj.errNumber, m_usersobj.errDescription, True)
                    Exit Try
                Else
                    Dim sMsg As String
                    sMsg = mRm.GetString("S00719") '"密码已清为空！"
                    Response.Write("<script>alert('" & sMsg & "');</script>")
                End If
            Catch ex As Exception
                errDebug(Me, -3001, ex.Message, True)
            Finally
                m_usersobj = Nothing
            End Try
        End If

        Dim sScript As String
        sScript = "setRow('" & iCurrRow + 1 & "','" & thisstyle.thselBgColor & "','" & thisstyle.thoutColor & "');"
        innerScript(Me, sScript, "JavaScript", "showMsgClientScript", True, 1)

    End Sub

    ''' <summary>
    ''' The values equal the department grid's cell indexes, one higher than the DataTable columns.
    ''' Col_isOuter 4 and Col_deptId 5 are the cells grid_itemDataBound hides. The code itself uses
    ''' literal numbers.
    ''' </summary>
    Private Enum Enum_DeptCol As Integer
        Col_deptNo = 1
        Col_deptName = 2
        Col_isOrg = 3
        Col_isOuter = 4
        Col_deptId = 5
    End Enum

    ''' <summary>
    ''' The values equal the user grid's cell indexes. Col_userId 1 is the hidden cell that delete,
    ''' unlock and clear-password read, and Col_userBuiltIn 5 is the cell tested before deleting.
    ''' </summary>
    Private Enum Enum_UserCol As Integer
        Col_userId = 1
        Col_userName = 2
        Col_userLogin = 3
        Col_userDept = 4
        Col_userBuiltIn = 5
        Col_userState = 6
    End Enum


End Class
