' Lists a user's open work items in a paged DataGrid and lets the user process, undo or open each
' item. On the first request Page_Load1 copies query-string choices (table id, repref, condition
' flag, group filter) into Session and ViewState. setDbGrid then fetches one page of records, from
' the work-item list when the table id is 0 or from the first loaded table otherwise, and hands
' them to showGrid, which builds a DataTable and binds it. Paging, sorting and row commands update
' ViewState (CurrentPageIndex, PageCount, sort keys, thisColIndex) and call setDbGrid again. Row
' commands find their hidden key cells through thisColIndex plus the fixed-column offset miFixCol.
Imports dhRichClient3
Imports ESCommon
Imports ESCore
Imports System.Drawing
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class Main_todoViews
    Inherits ESBasePage

    ''' <summary>
    ''' Rows per page. Page_Load1 takes it from Session("iPageSize") when that is positive,
    ''' otherwise from the grid style's pageSize. showGrid divides the total record count by it to
    ''' get PageCount.
    ''' </summary>
    Private iPageSizes As Integer      'PageSize
    ''' <summary>
    ''' Set by Page_Load1 to this page's path and appended as the aepUrl query value to every URL
    ''' this page opens or redirects to.
    ''' </summary>
    Private aepUrl As String
    ''' <summary>
    ''' Filled by getOrderInfo from a ViewState sort key. The main grid and newDetailTable share it,
    ''' and newDetailTable overwrites it with its own grid's sort.
    ''' </summary>
    Private msOrdByFld As String = ""  '排序字段
    Private miOrdBy As Long = 0        '排序方式 0-ascending ; 1-descending
    Private miFixCol As Integer = 5     '缺省值，固定列数，针对grid未显示时，用以获取列数
    ''' <summary>
    ''' Read from Session("tid1") in setDbGrid. 0 selects the work-item list; any other value
    ''' selects table data. It is also passed on as tid1 in the URLs built by row commands.
    ''' </summary>
    Private miTid As Integer = 0     '当前表Id
    ''' <summary>
    ''' True when the HeaderStyleWrap setting is 0. When false, grid_itemDataBound forces nowrap on
    ''' header cells.
    ''' </summary>
    Private mbStyleWrap As Boolean = False
    ''' <summary>
    ''' Longest text shown in a data cell before grid_itemDataBound cuts it. A value of 0 or less
    ''' turns cutting off.
    ''' </summary>
    Private mIMaxLen As Integer = 50
    ''' <summary>
    ''' grid_itemDataBound adds one entry per bound data row: the summed byte length of its cell
    ''' texts, stored as a string. showGrid reads the largest entry to size the grid. The list is
    ''' created fresh on each request.
    ''' </summary>
    Private varrayList As ArrayList = New ArrayList()
    ''' <summary>
    ''' Grid style taken from Session("GridStyleStructure") in Page_Load1. Every formatting routine
    ''' reads it, so it must be set before setDbGrid runs.
    ''' </summary>
    Private thisstyle As inc.styleInfo
    ''' <summary>
    ''' Filled by getTabs_ in setDbGrid. item(1) supplies the main grid's data, and a Count above 1
    ''' makes the detail column visible.
    ''' </summary>
    Dim m_oTabs As ESCore.ESxlTables = New ESCore.ESxlTables

    ''' <summary>
    ''' Positions of key fields (wiId, rcId, isFirst, state1, dlDate) among the data columns, set by
    ''' GetHiddenCols in showGrid. It is saved in ViewState so that postback handlers can find the
    ''' matching cells at position plus miFixCol.
    ''' </summary>
    Private thisColIndex As colIndex
    Public lNum, lNoNum, lDealNum As Long
    '显示pageIndex按钮方法
    Private Sub ShowButton()
        btnGo.Visible = True
        ' CurrentPageIndex is 0-based, so 1 is added for display.
        lblCurPage.Text = ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = ViewState("PageCount")

        If lblCurPage.Text = 1 Then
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

        ' Both texts are compared as strings. With PageCount 1 this and the first-page test both
        ' hold, which disables every direction.
        If lblCurPage.Text = lblPageNum.Text Then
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

    '设置datagrid指定列的显示标题为后面带加号的形式
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        ' The ViewState key "sort" + grid id holds either "" or "<field> asc|desc". Page_Load1
        ' sets sortdbGrid1 and newDetailTable sets its own keys before any sort click can reach
        ' here.
        Dim strtmp As String = ViewState("sort" & sender.id)
        Dim strtmp2, strDesAsc As String
        ' True when the stored value already carries a direction. Clicking the same field again
        ' flips it; clicking another field, or sorting for the first time, starts ascending.
        ' Example: stored "name asc" with a click on name gives "name desc"; a click on date gives
        ' "date asc".
        If (strtmp.ToLower.IndexOf(" desc") = -1 And strtmp.ToLower.IndexOf(" asc") = -1) = False Then
            strtmp2 = strtmp.Substring(0, strtmp.IndexOf(" "))
            If strtmp2 = e.SortExpression Then
                If strtmp.ToLower.IndexOf(" asc") = -1 Then
                    strDesAsc = " asc"
                Else
                    strDesAsc = " desc"
                End If
            Else
                strDesAsc = " asc"
            End If
        Else
            strDesAsc = " asc"
        End If

        ' setDbGrid reads this key back through getOrderInfo, so the new order takes effect on the
        ' rebuild.
        ViewState("sort" & sender.id) = CStr(e.SortExpression & strDesAsc)
        setDbGrid()
    End Sub

    '转到指定页
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' Non-numeric input becomes page 1. The value is then clamped to 1..PageCount. Example:
        ' PageCount 4 and input 9 give page 4, i.e. CurrentPageIndex 3.
        If Not IsNumeric(txtCurPage.Text) Then
            txtCurPage.Text = 1
        End If
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        setDbGrid()
    End Sub

    '前翻页
    Public Sub PageChange(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        ' Works from the page number shown in lblCurPage and does no range check. It relies on
        ' ShowButton hiding first/previous on page 1 and next/last on the last page.
        Dim strCurPage As String
        strCurPage = e.CommandArgument.ToString.ToLower

        If strCurPage = "first" Then
            lblCurPage.Text = 1
        ElseIf strCurPage = "pre" Then
            lblCurPage.Text = lblCurPage.Text - 1
        ElseIf strCurPage = "next" Then
            lblCurPage.Text = lblCurPage.Text + 1
        ElseIf strCurPage = "last" Then
            lblCurPage.Text = ViewState("PageCount")
        End If

        ' Turns the 1-based label value back into the 0-based index that setDbGrid passes to the
        ' data calls.
        ViewState("CurrentPageIndex") = lblCurPage.Text - 1

        setDbGrid()

    End Sub

    ' This part is really necessary for getting the current page number, since the value is needed for every postback
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        ' Restores the column positions saved by showGrid so that handlers running before Load can
        ' index cells.
        If Not (ViewState("thisColIndex") Is Nothing) Then
            thisColIndex = CType(ViewState("thisColIndex"), colIndex)
        End If
    End Sub

    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here

        ' 在此处放置用户代码以初始化页面
        If Session("conn") Is Nothing Then
            ' Without a connection in Session, the error is reported and the page stops before any
            ' settings, style or data are loaded.
            Call errWindow.errDebug(Me, 3859, Resources.res.S00272, True)
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
            Return
        End If
        ' This part is really necessary for getting the current page number, since the value is needed for every postback
        If Not (ViewState("thisColIndex") Is Nothing) Then
            thisColIndex = CType(ViewState("thisColIndex"), colIndex)
        End If
        aepUrl = "../Main/todoViews.aspx"

        ' Default 50 characters when the setting is absent.
        mIMaxLen = GetSettings("dataMaxLen", 50)
        mbStyleWrap = (GetSettings("HeaderStyleWrap", 0) = 0)

        thisstyle = Session("GridStyleStructure")
        Session("lastTime") = Now

        '==========

        If Session("iPageSize") > 0 Then
            ' A positive session page size overrides the style's page size.
            iPageSizes = Session("iPageSize")
        Else
            iPageSizes = thisstyle.pageSize
        End If

        ' Query-string and filter state is only read on the first request. Postbacks leave the
        ' grid to the event handlers, which call setDbGrid themselves.
        If Not Page.IsPostBack Then      '第一次运行本页
            If Not mRm Is Nothing Then
                Page.DataBind()

            End If

            ' The ifHasCond flag is kept in ViewState so that setDbGrid can tell, on every later
            ' postback, whether Session("DataCond") applies.
            If Not Request.QueryString("ifHasCond") Is Nothing Then
                ViewState("ifHasCond") = Request.QueryString("ifHasCond")
            Else
                ViewState("ifHasCond") = ""
            End If

            If ViewState("ifHasCond") = "" Then
                ' Only when no condition is passed are tid1 and repref reset from the query
                ' string, defaulting to "0" and "". When ifHasCond is set, the Session values from
                ' the earlier request are kept.
                If Not Request.QueryString("tid1") Is Nothing Then
                    Session("tid1") = Request.QueryString("tid1")
                Else
                    Session("tid1") = "0"
                End If

                If Not Request.QueryString("repref") Is Nothing Then
                    Session("repref") = Request.QueryString("repref")
                Else
                    Session("repref") = ""
                End If
            End If

            ' The condition button is shown only when a report reference exists to build
            ' conditions for.
            If Session("repref") = "" Then
                btnGotoCond.Visible = False
            Else
                btnGotoCond.Visible = True
            End If

            '==========
            If Not Request.UrlReferrer Is Nothing Then
                If Request.UrlReferrer.LocalPath Is Nothing Then
                    '不处理
                Else
                    ' Arriving from left_begin.aspx clears any group filter left from an earlier
                    ' tree click.
                    If Request.UrlReferrer.LocalPath.IndexOf("left_begin.aspx") > 0 Then
                        Session("grpFilter") = ""
                    End If
                End If
            End If

            '==========2005.1.18 -- 点击左边树上之节点： 2 节点对应的groupId 的ID
            If Not Request.QueryString("fldId") Is Nothing Then
                Dim fldId As String = Request.QueryString("fldId")
                If Not fldId Is Nothing AndAlso fldId.Length > 0 Then
                    Dim fldV As String = Request.QueryString("fldV")
                    If Not fldV Is Nothing AndAlso fldV.Length > 0 Then
                        ' The group filter is built only when both fldId and fldV are non-empty.
                        ' setDbGrid applies it to table data.
                        Session("grpFilter") = makeGrpFilter(fldId, fldV, False)
                    End If
                End If
            End If
            ' Any stored data condition is dropped unless this request explicitly carries
            ' ifHasCond=1.
            If ViewState("ifHasCond") <> "1" Then
                Session("DataCond") = ""
            End If
            '======================================================

            ViewState("sortdbGrid1") = ""
            ' The first load always starts unsorted on the first page.
            ViewState("CurrentPageIndex") = 0
            setDbGrid()

        Else           '第n次运行本页
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the main grid for the current page, sort, table id and filters; every paging, sort
    ''' and command handler calls it. Either branch leaves rs holding one page of records and ColId
    ''' the total record count. On any load error or empty result it jumps to not_get_items, which
    ''' hides the grid and resets paging to one empty page.
    ''' </summary>
    Public Sub setDbGrid()
        Dim rs As IRecordset        '记录集
        Dim Tab As ESxlTable        '表
        Dim ColId As Integer
        Dim rowCnt As Integer
        Dim sqlStr As String = ""     '数据过滤条件
        Dim rowCount As Long = -1   '返回的记录总数
        Dim lngErr As Integer = 0
        ' Splits the stored "field asc|desc" string into msOrdByFld and miOrdBy for the data
        ' calls.
        Call getOrderInfo(ViewState("sortdbGrid1"), msOrdByFld, miOrdBy)
        If Not Session("tid1") Is Nothing Then
            miTid = CInt(Session("tid1"))
        End If

        Dim strRepRefList As String = ""
        '标题格式如下：界面，字段

        strRepRefList = Session("repref")

        ' Loads the tables for the report reference into m_oTabs. Failure shows the empty state.
        If Not getTabs_(Me, m_oTabs, thisConn, strRepRefList, miTid) Then
            GoTo not_get_items
        End If

        '前一条记录序号和后一条记录序号
        '第一个列缺省为括入号列
        dbGrid1.Columns(colHeader.chkbox).Visible = False
        ' Both optional columns start hidden, and only the table-data branch turns them back on.
        dbGrid1.Columns(colHeader.detail).Visible = False
        rowCnt = iPageSizes
        ColId = 0

        If miTid = 0 Then
            Dim wShowFldStr As String = GetShowField(Me, thisConn, "workings")
            Dim objtmp As ESCore.ESWorkItems = New ESCore.ESWorkItems
            objtmp.connect(thisConn.m_state)
            ' Asks for page CurrentPageIndex + 1 (the call is 1-based) with rowCnt rows. ColId
            ' starts at 0 and is replaced with rs.TotalCount further down if still 0, giving the
            ' total that paging is computed from.
            rs = objtmp.GetList(thisConn.m_state.userId, ESCore.CESEnum_wiState.wi_open_all, Nothing, rowCnt, ViewState("CurrentPageIndex") + 1, wShowFldStr, msOrdByFld, miOrdBy, thisConn.replacerId, ColId, Nothing)
            If objtmp.errNumber <> 0 Then
                Call errWindow.errDebug(Me, objtmp.errNumber - vbObjectError, objtmp.errDescription, True)
                GoTo not_get_items
            Else
                ' Batch processing and row checkboxes are not offered for the plain work-item
                ' list.
                dbGrid1.Columns(colHeader.chkbox).Visible = False
                btnBatchDowi.Visible = False
            End If
        Else
            Dim sFilterTable As String = ""
            ' With ifHasCond=1, the condition saved in Session("DataCond") is converted by
            ' ReplaceFilterFlds into the filter passed to GetData.
            If ViewState("ifHasCond") = "1" Then
                '处理传入的条件
                sFilterTable = m_oTabs.ReplaceFilterFlds(CType(Session("DataCond"), String), False)
                If m_oTabs.errNumber <> 0 Then
                    Call errWindow.errDebug(Me, m_oTabs.errNumber - vbObjectError, m_oTabs.errDescription, True)
                    GoTo not_get_items
                End If
            End If

            Dim Filter As String
            Dim showFld As String
            showFld = GetShowField(Me, thisConn, "working")
            ' A missing group filter becomes "" so that GetData always gets a string.
            Filter = Session("grpFilter") : If Filter Is Nothing Then Filter = ""
            Tab = m_oTabs.item(1)
            ' sqlStr starts empty. Whatever it holds after this call is handed to showGrid as the
            ' hidden-column list.
            rs = Tab.GetData(thisConn.m_state.userId, Filter, "", miTid, rowCnt, ViewState("CurrentPageIndex") + 1, sFilterTable, showFld, ESCore.CESEnum_wiState.wi_open_all, ESCore.CESEnum_wiState1.wi_State_Nil, "", sqlStr, msOrdByFld, miOrdBy, ColId)
            If Tab.errNumber <> 0 Then
                Call errWindow.errDebug(Me, Tab.errNumber - vbObjectError, Tab.errDescription, True)
                GoTo not_get_items
            End If
            ' An empty result goes to the empty state before the checkbox and batch controls are
            ' shown.
            If rs.EOF OrElse rs.BOF Then
                rs = Nothing

                GoTo not_get_items
            End If

            dbGrid1.Columns(colHeader.chkbox).Visible = True
            btnBatchDowi.Visible = True

            ' The detail column is only useful when more than one table was loaded.
            If Me.m_oTabs.Count > 1 Then    ' 不是默认显示
                dbGrid1.Columns(colHeader.detail).Visible = True
            End If
        End If

        If rs.EOF Then
            GoTo not_get_items
        End If

        ' When the fetch left ColId at 0, the recordset's own TotalCount is used as the record
        ' total for paging.
        If ColId = 0 Then
            ColId = rs.TotalCount
        End If

        '显示数据
        showGrid(dbGrid1, rs, sqlStr, ColId)

        ' Any detail grids added to panelMain in this request are removed, whether data was found
        ' or not.
        If Not Me.panelMain.Controls.Count <= 0 Then Me.panelMain.Controls.Clear()
        Return
not_get_items:
        ' Empty state: the grid is hidden, the count shows 0, and paging is reset to one page at
        ' index 0 so that ShowButton disables navigation.
        Me.dbGrid1.Visible = False
        Me.lblRecordNum.Text = 0
        ViewState("PageCount") = 1
        ViewState("CurrentPageIndex") = 0
        Call ShowButton()
        If Not Me.panelMain.Controls.Count <= 0 Then Me.panelMain.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Copies the recordset into a DataTable, works out PageCount from rowCount, binds the grid and
    ''' sizes it. It then applies alternating colours, selection and hidden columns. Any exception
    ''' reports the error and resets paging as for an empty result; the colour and button steps
    ''' after the Try are then skipped.
    ''' </summary>
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As IRecordset, ByVal hiddenCols As String, ByVal rowCount As Integer)
        If rs.EOF Then Return
        Dim total As Integer = 0         ' Tracks width of grid
        Dim colStr As String         'Used for the databinding
        Try
            ' Shows only the columns that you want, can be placed somewhere else as well
            Dim i, j As Integer
            Dim sCol As String           '保存实际列标题 
            Dim colName As String
            Dim thisDataTable As DataTable
            Dim thisDataView As DataView
            '设置数据列
            colStr = GetHiddenCols(rs, thisColIndex, hiddenCols, True, rowCount)
            ViewState("thisColIndex") = thisColIndex
            thisDataTable = New DataTable
            For i = 0 To rs.FieldCount - 1
                colName = rs.FieldName(i)
                thisDataTable.Columns.Add(colName)
                ' Every column accepts nulls. Date fields are typed as DateTime so that
                ' grid_itemDataBound can recognise them by the value's type.
                thisDataTable.Columns(thisDataTable.Columns.Count - 1).AllowDBNull = True
                If rs.FieldType(i) = DataTypeEnum.adDate Then
                    thisDataTable.Columns(thisDataTable.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next
            ' Binds the progress hyperlink column to the _wiId field only when a work-item id
            ' column was found.
            If Not thisColIndex.wiId <= 0 Then
                CType(g.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).DataNavigateUrlField = "_wiId"
            End If

            Dim dr As DataRow
            Dim value As Object
            colName = ""
            i = 0
            Dim rowPerPage As Integer
            Dim ValueString As String
            rowPerPage = iPageSizes
            lblRecordNum.Text = rowCount
            ' PageCount is the ceiling of records over page size, never below 1. Example: 23
            ' records at 10 per page give 3 pages, and a stored index of 5 is pulled back to 2.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / rowPerPage))
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If
            ' The recordset holds only the requested page, so every row is copied. Paging comes
            ' from the data calls, not from DataGrid paging.
            Do While (Not rs.EOF) And (Not rs.BOF)
                dr = thisDataTable.NewRow()

                For j = 0 To rs.FieldCount - 1
                    value = rs.Fields(j)
                    dr(j) = value
                Next
                thisDataTable.Rows.Add(dr)
                rs.moveNext()
                i += 1
            Loop

            thisDataView = New DataView(thisDataTable)
            With g
                ' Column captions come from localised resources and are set on every rebind.
                CType(.Columns(1), System.Web.UI.WebControls.ButtonColumn).Text = Resources.res.S00086   '撤销
                CType(.Columns(2), System.Web.UI.WebControls.ButtonColumn).Text = Resources.res.S00046   '处理
                CType(.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).Text = Resources.res.S00274 '流程进度
                CType(.Columns(4), System.Web.UI.WebControls.ButtonColumn).Text = Resources.res.S00047   '打开
                Call DataStyleSet(g)
                .DataSource = thisDataView
                .PageSize = rowPerPage
                ' grid_itemDataBound runs for each item during DataBind. It formats cells and
                ' fills varrayList, which the width code below depends on.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()

                ' setHWeight "1" gives a fixed 96% width. Otherwise the width is taken from the
                ' widest row in bytes.
                If thisstyle.setHWeight = "1" Then
                    .Width = Unit.Parse("96%")
                Else
                    Dim kk As Integer = 0
                    For i = 0 To varrayList.Count - 1
                        If Val(varrayList(i)) > kk Then
                            kk = Val(varrayList(i))
                        End If
                    Next
                    ' Width is the longest row's byte count times (font size − 1), using whichever
                    ' of header and data font sizes gives more. Example: longest row 120 bytes,
                    ' header size 12 and data size 10 give max(1320, 1080) = 1320.
                    Dim value1 As Integer = kk * (Val(thisstyle.thbgFontSize) - 1)
                    Dim value2 As Integer = kk * (Val(thisstyle.HbgFontSize) - 1)
                    If value1 > value2 Then
                        .Width = Unit.Parse(value1.ToString)
                    Else
                        .Width = Unit.Parse(value2.ToString)
                    End If
                End If

                ' Marks the sorted column's header text from the stored sort string.
                If .AllowSorting Then
                    Call setGridHeaderText(g, ViewState("sortdbGrid1"))
                End If
            End With

        Catch ex As System.Xml.XmlException
            ' XML errors report their line number as the error code. Other errors below use -491.
            Call errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)
            Me.lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            Call ShowButton()
            Return

            ' Generic error for all kinds of other errors
        Catch ex As Exception
            Call errWindow.errDebug(Me, -491, ex.Message, True)
            Me.lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            Call ShowButton()
            Return
        End Try

        'If you don't have a javascript grid we don't need this
        If thisstyle.turnflag = "1" Then
            ' With turnflag "1" rows get alternating colours from the style. grid_itemDataBound
            ' then skips its hover scripts.
            Dim ill As Integer = g.Items.Count
            Dim imm As Integer
            For imm = 0 To ill - 1
                If imm Mod 2 = 0 Then
                    g.Items(imm).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items(imm).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                End If
            Next
        End If

        ' Show and hide buttons
        ShowButton()

        ' Selects the first row when nothing is selected, and also resets a selection left beyond
        ' the rows of a shorter page.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then
            g.SelectedIndex = 0
        End If

        If g.SelectedIndex > g.Items.Count - 1 Then g.SelectedIndex = 0

        ' Records how many declared columns come before the data columns. Cell lookups add
        ' thisColIndex positions to this offset.
        miFixCol = g.Columns.Count
        Call setGridHiddenCols(g, colStr, 0)
    End Sub

    ''' <summary>
    ''' Decides, per data row, whether the undo link is usable and what it says. A row qualifies
    ''' when state1 equals wi_appoint or isFirst is "2"; the undo column is shown only if at least
    ''' one row qualifies. The caption set here is what dbGrid_ItemCommand later matches to choose
    ''' between RepearWorkItem and ReleaseWorkItem.
    ''' </summary>
    Public Sub adjustMenu()
        If Me.dbGrid1.Items.Count = 0 Then Exit Sub

        Dim opwv As Boolean
        Dim opTitle As String = ""
        Dim showUndo As Boolean

        showUndo = False

        Dim item1 As TableRow
        ' Walks the rows of the grid's inner table, so header, footer and pager rows must be
        ' filtered out by item type.
        For Each item1 In dbGrid1.Controls(0).Controls
            If CType(item1, DataGridItem).ItemType = ListItemType.Item Or _
                CType(item1, DataGridItem).ItemType = ListItemType.AlternatingItem Or _
                CType(item1, DataGridItem).ItemType = ListItemType.SelectedItem Then


                '判断是否需要选择
                '如果第一步为2，或状态state=1，可以撤销
                opwv = False
                ' The cell text is compared with the enum value, so the comparison is numeric.
                If item1.Cells(thisColIndex.state1 + miFixCol).Text = ESCore.CESEnum_wiState1.wi_appoint Or _
                    item1.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                    opwv = True
                End If

                ' Non-qualifying rows lose the link control, leaving an empty cell.
                If opwv = False Then
                    item1.Cells(colHeader.undo).Controls.Clear()
                Else
                    ' isFirst "2" takes precedence: it gets the S00087 caption and confirmation
                    ' even when state1 is also wi_appoint.
                    If item1.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                        opTitle = Resources.res.S00087
                        CType(item1.Cells(colHeader.undo).Controls.Item(0), LinkButton).Attributes.Add("onclick", _
                            "javascript:return confirm(""" & Resources.res.S01039 & """)")
                    Else
                        If item1.Cells(thisColIndex.state1 + miFixCol).Text = ESCore.CESEnum_wiState1.wi_appoint Then
                            opTitle = Resources.res.S01038
                            CType(item1.Cells(colHeader.undo).Controls.Item(0), LinkButton).Attributes.Add("onclick", _
                                "javascript:return confirm(""" & Resources.res.S01040 & """)")
                        End If
                    End If
                    CType(item1.Cells(colHeader.undo).Controls.Item(0), LinkButton).Text = opTitle
                    showUndo = True
                End If
            End If
        Next
        ' The column is hidden entirely when no row offers an undo.
        dbGrid1.Columns(colHeader.undo).Visible = showUndo
    End Sub
    '----------------------------------------2005.3.31
    Private Sub maskWi_wait()
        ' Adds marker icons next to the text of cell 2 of each data row. A state1 value of "2"
        ' gets the redo icon. Otherwise, a deadline date earlier than now gets the delay icon.
        For Each item1 As System.Web.UI.WebControls.DataGridItem In dbGrid1.Items()
            If item1.ItemType = ListItemType.Item Or _
               item1.ItemType = ListItemType.AlternatingItem Or _
               item1.ItemType = ListItemType.SelectedItem Then
                Dim title As String = item1.Cells(2).Text
                ' The redo mark is checked first, so a row that has it never gets the delay icon.
                If item1.Cells(thisColIndex.state1 + miFixCol).Text = "2" Then
                    Dim lb As New Label
                    With lb
                        .Text = title
                    End With
                    item1.Cells(2).Controls.Add(lb)

                    Dim img As New HtmlImage
                    With img
                        .Height = 16
                        .Width = 16
                        .Src = "../images/redo_red.bmp"
                    End With
                    item1.Cells(2).Controls.Add(img)
                ElseIf IsDate(item1.Cells(thisColIndex.dlDate + miFixCol).Text) Then
                    ' Only deadlines already past earn the delay mark.
                    If DateTime.Compare(CType(item1.Cells(thisColIndex.dlDate + miFixCol).Text, DateTime), Now) < 0 Then
                        ' Dates whose OLE automation value is 0 or below get no icon.
                        If CDate(item1.Cells(thisColIndex.dlDate + miFixCol).Text).ToOADate > 0 Then
                            Dim lb As New Label
                            With lb
                                .Text = title
                            End With
                            item1.Cells(2).Controls.Add(lb)
                            Dim img As New HtmlImage
                            With img
                                .Height = 16
                                .Width = 16
                                .Src = "../images/DELAY.bmp"
                            End With
                            item1.Cells(2).Controls.Add(img)
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    '----------------------------------------added 2005.3.31
    Public Sub newDetailTable(ByVal Tab As ESxlTable, ByVal rcId As String, ByVal wiId As String, ByVal state As ESCore.CESEnum_wiState, ByVal state1 As ESCore.CESEnum_wiState1)

        '2 开始 *************增加表名称 20041202************ 
        Dim lbl As New System.Web.UI.WebControls.Label
        ' Adds a caption and a read-only, non-paged, sortable grid for one table's rows belonging
        ' to rcId and wiId. Both go into panelMain after anything already there. The caption shows
        ' the table alias, or its name when the alias is empty, and is removed again when there
        ' are no rows. setDbGrid clears panelMain, so these grids only survive when added after
        ' it.
        With lbl
            .ID = "lbl" & Tab.Id
            .Text = "[ " & IIf(Not Tab.Alias = "", Tab.Alias, Tab.Name) & " ]"
            .Font.Bold = True
            .Attributes.Add("align", "left")
            .ForeColor = Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With
        panelMain.Controls.Add(lbl)
        '2 end 20041202 ********************************

        '子表数据只展示不提供编辑

        Dim thisDataTable As DataTable
        Dim thisDataView As DataView
        Dim dg As New DataGrid
        Dim arCol As String
        '2 开始 *************排序 20041202.把 Sort 赋值给 ViewState ************ 
        If ViewState("sortdbGrid" & Tab.Id) Is Nothing Then
            ' Each detail grid keeps its own sort key "sortdbGrid" + table id, created empty on
            ' first use so that dataGridSort can read it.
            ViewState("sortdbGrid" & Tab.Id) = ""
        End If
        ' Overwrites the shared msOrdByFld and miOrdBy with this grid's order.
        Call getOrderInfo(ViewState("sortdbGrid" & Tab.Id), msOrdByFld, miOrdBy)
        '2 end 20041202 ********************************

        Dim rs As IRecordset
        arCol = ""

        ' Page size 0 and page 1 are passed, with no filter table or show-field list. arCol is
        ' filled by the call and later becomes the hidden-column list.
        rs = Tab.GetData(thisConn.m_state.userId, Nothing, rcId, miTid, 0, 1, "", "", state, state1, wiId, arCol, msOrdByFld, miOrdBy, 0)

        '不能读取时，不显示grid
        If Tab.errNumber <> 0 Then
            Call errWindow.errDebug(Me, Tab.errNumber - vbObjectError, Tab.errDescription, True)
            Me.dbGrid1.Visible = False
            If Not Me.panelMain.Controls.Count <= 0 Then Me.panelMain.Controls.Clear()
            Return
        End If
        ' An empty result drops the caption already added, so no heading appears without a table.
        If rs.EOF = True OrElse rs.BOF Then
            panelMain.Controls.Remove(lbl)
            Return    '### 未返回记录时，不再生成表
        End If

        Dim i As Integer
        Dim dr As DataRow
        '动态生成新表
        '1) 生成数据列
        thisDataTable = New DataTable
        ' Date and double fields are typed so that DataView.Sort orders them by value rather than
        ' as text.
        For i = 0 To rs.FieldCount - 1
            thisDataTable.Columns.Add(rs.FieldName(i))
            thisDataTable.Columns(thisDataTable.Columns.Count - 1).AllowDBNull = True
            If rs.FieldType(i) = DataTypeEnum.adDate Then
                thisDataTable.Columns(thisDataTable.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                '----------------2005-09-22增加 
            ElseIf rs.FieldType(i) = DataTypeEnum.adDouble Then
                thisDataTable.Columns(thisDataTable.Columns.Count - 1).DataType = System.Type.GetType("System.Double")
                '----------------end 2005-09-22增加 
            End If
        Next

        '2) 加入数据
        While rs.EOF = False And rs.BOF = False
            dr = thisDataTable.NewRow
            For i = 0 To rs.FieldCount - 1
                ' DBNull is kept as null. Other values are stored as strings, which the typed
                ' columns convert back.
                If IsDBNull(rs.Fields(i)) Then
                    dr(i) = DBNull.Value
                Else
                    dr(i) = rs.Fields(i).ToString
                End If
            Next
            thisDataTable.Rows.Add(dr)

            rs.moveNext()
        End While

        thisDataView = New DataView(thisDataTable)
        ' The stored "field asc|desc" string is used directly as the DataView sort expression.
        thisDataView.Sort = ViewState("sortdbGrid" & Tab.Id)
        If thisDataView.Count = 0 Then Return

        Try
            With dg
                ' Grid ids are unique per table id, and dataGridSort builds its ViewState key from
                ' that id.
                .ID = "dbGrid" & Tab.Id
                .AllowPaging = False
                .AllowSorting = True
                .AutoGenerateColumns = True
                .CellPadding = 3
                .CellSpacing = 0
                .BorderWidth = Unit.Pixel(1)

                Call DataStyleSet(dg)
                .DataSource = thisDataView
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
                '------------------------
                If .AllowSorting Then
                    Call setGridHeaderText(dg, ViewState("sortdbGrid" & Tab.Id))
                End If
                ' Header clicks go to dataGridSort, which flips this grid's sort key and rebuilds.
                AddHandler .SortCommand, AddressOf dataGridSort

                .Attributes.Add("style", "margin-top: 5px;margin-bottom: 10px;margin-left:20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With

        Catch ex As Exception
            Call errWindow.errDebug(Me, -3001, ex.Message, True)

        End Try

        ' The grid is added even if binding threw, after the error has been reported.
        panelMain.Controls.Add(dg)

        '#### 设置不显示的列 ######
        ' 获取隐藏列
        arCol = GetHiddenCols(rs, Me.thisColIndex, arCol, False, 0)
        If arCol.Length > 0 Then
            Call setGridHiddenCols(dg, arCol, 0)
        End If
    End Sub

    ''' <summary>
    ''' Handles the row buttons. The work item's wiId, rcId and isFirst are read from hidden cells
    ''' located with thisColIndex, restored from ViewState, plus miFixCol. Rows with an empty wiId
    ''' are ignored.
    ''' </summary>
    Private Sub dbGrid_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.ItemCommand
        If Not (ViewState("thisColIndex") Is Nothing) Then
            thisColIndex = CType(ViewState("thisColIndex"), colIndex)
        End If
        Dim item As System.Web.UI.WebControls.DataGridItem = e.Item
        Dim opLnk As System.Xml.XmlElement = Session("goOp")

        Dim wiId As String = e.Item.Cells(thisColIndex.wiId + miFixCol).Text
        Dim isFirst As Boolean = e.Item.Cells(thisColIndex.isFirst + miFixCol).Text = "2"
        Dim rcId As String = e.Item.Cells(thisColIndex.rcId + miFixCol).Text
        If wiId = "" Then Return
        Dim obj As ESM = New ESM
        obj.connect(thisConn.m_state, Nothing, True)
        obj.connect(thisConn.m_state, thisConn.conn, True)

        Dim sUrl As String
        Select Case e.CommandName
            Case "dowi"
                Dim isOpened As Boolean
                Dim isReadOnly As Boolean

                Dim success As Boolean
                ' Marks the item open. isReadOnly is read after the call and decides both the
                ' commit step and the URL flag.
                success = obj.MarkOpen(rcId, wiId, isOpened, isReadOnly, True)
                If Not success Then
                    Call errWindow.errDebug(Me, obj.errNumber - vbObjectError, obj.errDescription, True)
                Else
                    '--------- for freeitem
                    If isReadOnly Then
                        ' Read-only items are committed right away. A failure ends the handler
                        ' without navigating.
                        If Not obj.CommitWorkItem(Nothing, rcId, "", "", wiId, Nothing, False, False, "", False, Nothing, Nothing) Then
                            Call errWindow.errDebug(Me, obj.errNumber - vbObjectError, obj.errDescription, True)
                            GoTo CMERR
                        End If
                    End If

                    ' repref, rcId and wiId are URL-encoded. aepUrl and miTid are appended as they
                    ' are.
                    sUrl = "../Appfunc/main.aspx?repref=" & Server.UrlEncode(CStr(Session("repref"))) & "&rcId=" & Server.UrlEncode(rcId) & "&wiId=" & Server.UrlEncode(wiId) & "&aepUrl=" & aepUrl & "&tid1=" & miTid & "&isReadOnly=" & IIf(isReadOnly, 1, 0)

                    If Not isReadOnly Then
                        ' The Session("dowi") flag is set only for editable items.
                        Session("dowi") = True
                    End If

                    ' Read-only items with AutoRefreshWiTreeNode = "1" are opened by client script
                    ' in a window named after the Boolean text. All other cases redirect in place.
                    If isReadOnly = True AndAlso GetSettings("AutoRefreshWiTreeNode", "") = "1" Then
                        ' 如果是已审查的工作项，修改常数表设置的话，且处理完成功，可自动关闭
                        Dim sScripts As String = "open('" & System.Web.HttpUtility.JavaScriptStringEncode(sUrl) & "','" & CStr(isReadOnly) & "')"

                        Call innerScript(Me, sScripts, "JavaScript", "showMsgClientScript", False, 1)
                    Else
                        Response.Redirect(sUrl)
                    End If

                End If
            Case "undo"
                ' The action is chosen by the link text that adjustMenu assigned, so these
                ' captions must stay identical to the resource strings compared here.
                Dim command As String = CType(e.CommandSource, LinkButton).Text
                Select Case command
                    Case Resources.res.S00087   '"撤销处理、生效"
                        Dim success As Boolean = obj.RepearWorkItem(wiId, True, "")
                        If Not success Then
                            Call errWindow.errDebug(Me, obj.errNumber - vbObjectError, rmFunc(Resources.res.S01041, command), True)
                            GoTo CMERR
                        End If
                    Case Resources.res.S01038   '放弃本次处理
                        Dim success As Boolean = obj.ReleaseWorkItem(wiId)
                        If Not success Then
                            Call errWindow.errDebug(Me, obj.errNumber - vbObjectError, rmFunc(Resources.res.S01041, command), True)
                            GoTo CMERR
                        End If
                End Select

                ' Refreshes the grid and then shows a VBScript message box confirming the action.
                ' Both happen only after the undo call succeeded.
                setDbGrid()
                Call innerScript(Me, _
                    "MsgBox space(5) & """ & rmFunc(Resources.res.S01041, command) & """ & space(15), vbInformation+vbOKOnly,""" & Resources.res.S00147 & """" & vbCr, "vbscript", "showMsgClientScript", True, 0)

            Case "open"
                sUrl = "../Appfunc/main.aspx?repref=" & Server.UrlEncode(CStr(Session("repref"))) & "&rcId=" & Server.UrlEncode(rcId) & "&wiId=" & Server.UrlEncode(wiId) & "&aepUrl=" & aepUrl & "&tid1=" & miTid & "&isReadOnly=1"

                ' Opens the read-only view in a new browser window and leaves this page in place,
                ' rebuilt.
                Response.Write("<script>window.open('" & System.Web.HttpUtility.JavaScriptStringEncode(sUrl) & "','_blank')</script>")
                setDbGrid()
        End Select
        Return
CMERR:
    End Sub

    ''' <summary>
    ''' Formats each item as it binds. Every cell, including a leading link or hyperlink, first gets
    ''' the data-row font size and colour. Rows without a data item (header, footer, pager) are then
    ''' restyled with header settings and optional nowrap. Data rows get date cleanup, text cutting,
    ''' a byte-length entry in varrayList and, unless turnflag is "1", hover scripts.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        '2 disable all the titles' links
        Dim i As Long
        For i = 0 To e.Item.Cells.Count - 1
            With e.Item.Cells(i)
                .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                .Style.Add("color", thisstyle.HbgFontColor)
                If .Controls.Count > 0 Then
                    If .Controls(0).GetType().Name.ToLower = "linkbutton" OrElse .Controls(0).GetType().Name.ToLower = "datagridlinkbutton" Then
                        CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                    ElseIf .Controls(0).GetType().Name.ToLower = "hyperlink" Then
                        CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)

                    End If
                End If
            End With
        Next
        '2 end ************************
        '1 设置不截取数据,标题截取还是要的

        If e.Item.DataItem Is Nothing Then
            'if is the title-line
            For i = 0 To e.Item.Cells.Count - 1
                ' Header settings replace the data-row font size and colour just applied to the
                ' cell and its link.
                With e.Item.Cells(i)
                    .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                    .Style.Add("color", thisstyle.thbgFontColor)
                    If .Controls.Count > 0 Then
                        If .Controls(0).GetType().Name.ToLower = "linkbutton" OrElse .Controls(0).GetType().Name.ToLower = "datagridlinkbutton" Then
                            CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.thbgFontColor)
                        ElseIf .Controls(0).GetType().Name.ToLower = "hyperlink" Then
                            CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.thbgFontColor)
                        End If
                    End If
                End With
            Next


            ' With mbStyleWrap false, nowrap is applied to every header cell whatever wrap setting
            ' the cell already had.
            If Not mbStyleWrap Then
                '3 无换行时，再标题后加 nowrap 不论是否设置了 wrap
                For i = 0 To e.Item.Cells.Count - 1
                    With e.Item.Cells(i)
                        .Attributes.Remove("nowrap")
                        .Attributes.Add("nowrap", "nowrap")
                    End With
                Next
                '3 end ************************
            End If
        Else
            Dim iCount As Integer = e.Item.Cells.Count - 1
            Dim columnIndex As Integer
            Dim columnValue As String
            Dim iLen As Integer = 0
            ' Only data columns, from miFixCol on, are touched; the leading command columns keep
            ' their content.
            For columnIndex = miFixCol To iCount
                If e.Item.Cells(columnIndex).Visible Then
                    columnValue = e.Item.Cells(columnIndex).Text.Trim
                    If columnValue <> "" Then   '有值时才进行处理 2010.11.30
                        If IsDate(columnValue) Then
                            ' The matching field is found in the row data at columnIndex −
                            ' miFixCol. Only genuine DateTime values get date handling, and such
                            ' cells are never cut.
                            If e.Item.DataItem(columnIndex - miFixCol).GetType().ToString().ToLower() = "system.datetime" Then
                                '清楚0：00:00时间显示
                                If CDate(columnValue).ToOADate <= 0 Then
                                    ' Date values with an OLE automation value of 0 or below are
                                    ' blanked.
                                    e.Item.Cells(columnIndex).Text = ""
                                ElseIf (Hour(CDate(columnValue)) = 0 AndAlso Minute(CDate(columnValue)) = 0 AndAlso Second(CDate(columnValue)) = 0) Then
                                    ' A time of exactly midnight is dropped, leaving only the
                                    ' short date; any other time is kept.
                                    e.Item.Cells(columnIndex).Text = CDate(columnValue).ToShortDateString
                                End If

                                Continue For
                            End If
                        End If

                        ' Example: with mIMaxLen 50, an 80-character text shows its first 50
                        ' characters followed by " ...".
                        If Len(columnValue) > mIMaxLen And mIMaxLen > 0 Then
                            e.Item.Cells(columnIndex).Text = Left(columnValue, mIMaxLen) & " ..."
                        End If
                    End If
                End If
            Next

            ' Byte counts use the system default encoding, so multi-byte characters count wider
            ' than single-byte ones in the width calculation.
            Dim myByte As System.Text.Encoding = System.Text.Encoding.Default

            For iCount = 0 To e.Item.Cells.Count - 1
                iLen = iLen + myByte.GetByteCount(e.Item.Cells(iCount).Text)
            Next

            ' The row length is recorded after cutting, so truncated cells count at their
            ' shortened size.
            varrayList.Add(iLen.ToString)

            '2 disable all the hovers' link 'applied for not only the header
            If thisstyle.turnflag = "1" Then Exit Sub

            ' Hover scripts are added only to data rows.
            If e.Item.ItemType = ListItemType.Item Or _
               e.Item.ItemType = ListItemType.AlternatingItem Or _
               e.Item.ItemType = ListItemType.SelectedItem Then
                ' When the selected and hover colours differ, rowHoverScript builds both scripts.
                ' Otherwise inline scripts are used.
                If thisstyle.thselBgColor.Trim.ToLower <> thisstyle.thoverColor.Trim.ToLower Then
                    e.Item.Attributes.Add("onmouseover", publicCls.rowHoverScript(thisstyle.thselBgColor.Trim.ToLower, thisstyle.thoverColor))
                    e.Item.Attributes.Add("onmouseout", publicCls.rowHoverScript(thisstyle.thselBgColor.Trim.ToLower, thisstyle.thoutColor))
                Else
                    e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & thisstyle.thoverColor & "'")
                    Dim selIndex As Integer = dbGrid1.SelectedIndex
                    If selIndex < 0 Then
                        selIndex = 0
                    End If
                    ' The selected row (the first when none is selected) gets no mouseout reset,
                    ' so it keeps its selection colour.
                    If selIndex <> e.Item.ItemIndex Then
                        e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & thisstyle.HbgColor & "'")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid so that the new selection is styled on a fresh bind.
    ''' </summary>
    Private Sub dbGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbGrid1.SelectedIndexChanged
        setDbGrid()
    End Sub

    Private Sub btnGotoCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoCond.Click
        ' Passes this page's path along so the condition page can come back to it.
        Response.Redirect("../Appfunc/dataCond.aspx" & "?aepUrl=" & aepUrl)
    End Sub

    ''' <summary>
    ''' Copies header and data-row style settings onto a grid. Each flag turns its font feature on
    ''' only when equal to 1.
    ''' </summary>
    Public Overloads Sub DataStyleSet(ByVal g As DataGrid)
        With g
            '标题
            .SelectedItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thselBgColor)
            .HeaderStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thBgColor)
            .HeaderStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.thbgFontColor)
            .HeaderStyle.Font.Name = thisstyle.thbgFontName
            If thisstyle.setBold = 1 Then
                .HeaderStyle.Font.Bold = True
            Else
                .HeaderStyle.Font.Bold = False
            End If
            If thisstyle.setItalic = 1 Then
                .HeaderStyle.Font.Italic = True
            Else
                .HeaderStyle.Font.Italic = False
            End If
            If thisstyle.setOverline = 1 Then
                .HeaderStyle.Font.Overline = True
            Else
                .HeaderStyle.Font.Overline = False
            End If
            If thisstyle.setUnderline = 1 Then
                .HeaderStyle.Font.Underline = True
            Else
                ' When underline is off, the header gets the delUnderline CSS class rather than
                ' Underline = False.
                .HeaderStyle.CssClass = "delUnderline"
            End If
            If thisstyle.setStrikeout = 1 Then
                .HeaderStyle.Font.Strikeout = True
            Else
                .HeaderStyle.Font.Strikeout = False
            End If
            ' Header height is the style height minus 12. Example: theight 30 gives 18, parsed as
            ' pixels.
            .HeaderStyle.Height = Unit.Parse(thisstyle.theight - 12)
            If thisstyle.setClrj = 1 Then
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            '数据行
            .ItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.HbgColor)
            .ItemStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.HbgFontColor)
            .ItemStyle.Font.Name = thisstyle.HbgFontName
            If thisstyle.setHBold = 1 Then
                .ItemStyle.Font.Bold = True
            Else
                .ItemStyle.Font.Bold = False
            End If
            If thisstyle.setHItalic = 1 Then
                .ItemStyle.Font.Italic = True
            Else
                .ItemStyle.Font.Italic = False
            End If
            If thisstyle.setHOverline = 1 Then
                .ItemStyle.Font.Overline = True
            Else
                .ItemStyle.Font.Overline = False
            End If
            If thisstyle.setHUnderline = 1 Then
                .ItemStyle.Font.Underline = True
            Else
                .ItemStyle.Font.Underline = False
            End If
            If thisstyle.setHStrikeout = 1 Then
                .ItemStyle.Font.Strikeout = True
            Else
                .ItemStyle.Font.Strikeout = False
            End If
            If thisstyle.setHClrj = 1 Then
                .ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .ItemStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            .ItemStyle.Height = Unit.Parse(thisstyle.Htheight - 12)
        End With

    End Sub

    ''' <summary>
    ''' Indexes of the declared columns in the page's grid, used with Columns() and Cells(). Data
    ''' columns start after these, at the offset held in miFixCol.
    ''' </summary>
    Private Enum colHeader
        chkbox = 0
        undo = 4
        detail = 1
        proc = 3
        dowi = 2
        open = 5
    End Enum
End Class
