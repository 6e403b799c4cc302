' Lists the records of the report in Session("repref") in a paged, sortable main grid, with one
' grid per subsidiary table below it holding the rows linked to the selected main row. Page_Load
' reads configuration and the session grid style, seeds ViewState on the first request and calls
' setdbgrid on every request. The paging, sorting, selection and row-command handlers change
' ViewState or call the workflow objects, then call setdbgrid again. setdbgrid queries the first
' table, showGrid binds it, adjustMenu prunes each row's command buttons and newDetailTable adds
' the other tables. They share ViewState (page index, page count, sort strings, thisColIndex) and
' miFixCol.
Imports ESCore
Imports ESCommon
Imports ESBP.App

Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports System.Data
Imports System.Drawing
Imports System.Xml
Imports ESEnum


Partial Class Appfunc_dataQuery
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Page controls declared WithEvents, so the Handles clauses below (btnGo.Click,
    ''' btnGotoCond.Click and the dbGrid1 events) attach to them. In dbGrid1, the declared button
    ''' columns come first and the data cells follow them.
    ''' </summary>
    Protected WithEvents btnGotoCond As System.Web.UI.WebControls.LinkButton
    Protected WithEvents export As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lbl1 As System.Web.UI.WebControls.Label
    Protected WithEvents dbGrid1 As System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblRecordNum As System.Web.UI.WebControls.Label
    Protected WithEvents btnFirst As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblFirst As System.Web.UI.WebControls.Label
    Protected WithEvents btnPre As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblPre As System.Web.UI.WebControls.Label
    Protected WithEvents btnNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblNext As System.Web.UI.WebControls.Label
    Protected WithEvents btnLast As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblLast As System.Web.UI.WebControls.Label
    Protected WithEvents lblCurPage As System.Web.UI.WebControls.Label
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents txtCurPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnGo As System.Web.UI.WebControls.Button
    Protected WithEvents panelMain As System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Order field and direction that getOrderInfo fills from a ViewState sort string just before
    ''' each GetData call. The main and detail queries share these two fields, so each call
    ''' overwrites the previous values.
    ''' </summary>
    Private sOrdByFld As String = ""
    Private iOrdBy As Long = 0
    ''' <summary>
    ''' Return address handed to dataCond.aspx by btnGotoCond_Click. It is reassigned on every
    ''' Page_Load.
    ''' </summary>
    Private aepUrl As String

    ' 不可拷贝的状态值，逻辑处理工作项目时也使用本属性
    Private miNoCopy As Integer = 0
    ' 详细表中输出数据域的最大长度
    Private mIMaxLen As Integer = 50
    ' 头部标题栏所在table的style——nowrap属性
    Private mbStyleWrap As Boolean = False

    ''' <summary>
    ''' Starts at -1 and is set to 0 by setdbgrid whenever Session("flag") is not "TR".
    ''' </summary>
    Private miMultiUpd As Integer = -1     ' 设置是否是多方协同处理的申请单
    ''' <summary>
    ''' setdbgrid resets this to dbGrid1.Columns.Count, which counts only the declared columns. A
    ''' data field at index k is therefore read from cell k + miFixCol. With 9 declared columns, the
    ''' field at index 1 sits in cell 10.
    ''' </summary>
    Private miFixCol As Integer = 9 '定义了按钮列（拷贝,打开,撤回，恢复，修改，删除）
    ''' <summary>
    ''' Set from the exprotExlToLocal setting. While it is False, bPrint stays False, and setdbgrid
    ''' hides the checkbox column and the export control.
    ''' </summary>
    Private mbCanExport As Boolean = False
    ''' <summary>
    ''' Selected-row background colour and the alternating-colour switch ("1" = on), both copied
    ''' from the session grid style in Page_Load.
    ''' </summary>
    Private selbgcolor As String = ""
    Private turnflag As String = ""
    ''' <summary>
    ''' grid_itemDataBound appends each bound data row's total byte length here as a string. When
    ''' setHWeight is not "1", showGrid takes the largest entry to size the main grid.
    ''' </summary>
    Private varrayList As New ArrayList
    ''' <summary>
    ''' Grid style read from Session("GridStyleStructure") on every Page_Load. All colour, font,
    ''' size and page-size decisions come from it.
    ''' </summary>
    Dim thisstyle As inc.styleInfo

    ''' <summary>
    ''' Table set filled by getTabs_. Item 1 (1-based) is the main table shown in dbGrid1, and items
    ''' 2 onward become the detail grids.
    ''' </summary>
    Private m_oTabs As ESxlTables = New ESxlTables
    ''' <summary>
    ''' showGrid resets this and sets it True when any row on the current page has a non-empty wiId
    ''' value.
    ''' </summary>
    Private m_bHasWi As Boolean   '记录列表中是否存在已有工作项目
    ''' <summary>
    ''' Positions of key fields (rcId, wiId, lockState, canUpdate and others) inside the result set,
    ''' filled by GetHiddenCols in showGrid and saved in ViewState. Add miFixCol to get the cell
    ''' index in dbGrid1.
    ''' </summary>
    Private thisColIndex As colIndex
    ''' <summary>
    ''' Cell indexes of the declared button columns in dbGrid1. Implicit numbering continues from
    ''' rcId = 1, so detail = 2, proc = 3, open = 4, redo = 5, undo = 6, update = 7 and delete = 8.
    ''' These match the hard-coded column indexes in showGrid and grid_itemDataBound.
    ''' </summary>
    Public Enum colHeader
        chkbox = 0
        rcId = 1
        detail
        proc
        open
        redo
        undo
        update
        delete
    End Enum

    ''' <summary>
    ''' Typed views of the current request's profile and application object, read from HttpContext
    ''' rather than the page.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return DirectCast(HttpContext.Current.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(HttpContext.Current.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Syncs the pager with ViewState. The shown page is CurrentPageIndex + 1. At each end of the
    ''' range the link buttons are swapped for their plain-label twins. With one page (PageCount 1),
    ''' all four links become labels. The string-to-number comparisons rely on VB implicit
    ''' conversion.
    ''' </summary>
    Private Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = Me.ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = Me.ViewState("PageCount")
        '判断当前页是否首页 如果是首页隐藏首页，前页按钮，反之显示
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
        '判断当前页是否最后页 如果是隐藏最后页，后页按钮，反之显示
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

    ''' <summary>
    ''' Toggles the sort stored under "sort" + grid ID, so dbGrid1 uses "sortdbGrid1" and a detail
    ''' grid "dbGrid&lt;tableId&gt;", the same keys read in setdbgrid and newDetailTable. Clicking
    ''' the sorted field flips its direction, and any other field starts ascending. Example: stored
    ''' "Name asc", click Name gives "Name desc"; click Age gives "Age asc".
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)

        Dim thisSortStr As String = Me.ViewState("sort" & sender.id)
        Dim thisSortField As String
        Dim thisSortType As String
        ' True when the stored string has a " desc" or " asc" suffix. An empty string from the
        ' first request falls to the Else branch and sorts ascending.
        If Not (thisSortStr.ToLower.IndexOf(" desc") = -1 And thisSortStr.ToLower.IndexOf(" asc") = -1) Then
            ' The field name is the text before the first space, which is then compared with the
            ' clicked column's sort expression.
            thisSortField = thisSortStr.Substring(0, thisSortStr.IndexOf(" "))
            If thisSortField = e.SortExpression Then
                If thisSortStr.ToLower.IndexOf(" asc") = -1 Then _
                    thisSortType = " asc" Else thisSortType = " desc"
            Else
                thisSortType = " asc"
            End If
        Else
            thisSortType = " asc"
        End If

        Me.ViewState("sort" & sender.id) = e.SortExpression & thisSortType
        ' The grids are rebuilt so the new order reaches the DataView or the query.
        setdbgrid(Session("repref"))

    End Sub

    ''' <summary>
    ''' Clamps the typed page number to 1..PageCount before storing the zero-based index. With
    ''' PageCount 5, an entry of 9 becomes 5 (index 4), and "abc" or 0 becomes 1 (index 0).
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If Not IsNumeric(txtCurPage.Text) Then
            txtCurPage.Text = 1
        End If
        If txtCurPage.Text > Me.ViewState("PageCount") Then
            txtCurPage.Text = Me.ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        Me.ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        setdbgrid(Session("repref"))
    End Sub

    ''' <summary>
    ''' Steps from the page number shown in lblCurPage, whose text survives postback through view
    ''' state. On page 3, "pre" gives 2 and stores index 1. There is no clamp here: ShowButton hides
    ''' the links at the ends, and showGrid pulls an index past the last page back to PageCount - 1.
    ''' </summary>
    Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim Cmd As Object = e.CommandArgument
        If Cmd = "first" Then
            lblCurPage.Text = 1
        ElseIf Cmd = "pre" Then
            lblCurPage.Text -= 1
        ElseIf Cmd = "next" Then
            lblCurPage.Text += 1
        ElseIf Cmd = "last" Then
            lblCurPage.Text = Me.ViewState("PageCount")
        End If
        Me.ViewState("CurrentPageIndex") = lblCurPage.Text - 1
        setdbgrid(Session("repref"))
    End Sub

    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' Copies thisColIndex back from ViewState when an entry is present.
        If Not Me.ViewState("thisColIndex") Is Nothing Then Me.thisColIndex = Me.ViewState("thisColIndex")
    End Sub

    ''' <summary>
    ''' Reads the optional settings before any grid is built, because setdbgrid and the binding
    ''' handlers use them on this request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        aepUrl = "../Appfunc/dataQuery.aspx"
        ' noCopy = 1 makes the open link use window.open instead of a plain href (see
        ' grid_itemDataBound).
        If Not System.Configuration.ConfigurationManager.AppSettings("noCopy") Is Nothing Then
            miNoCopy = CInt(System.Configuration.ConfigurationManager.AppSettings("noCopy"))
        End If
        '读取配置文件中详细表中数据域最大长度
        If Not System.Configuration.ConfigurationManager.AppSettings("dataMaxLen") Is Nothing _
            AndAlso IsNumeric(System.Configuration.ConfigurationManager.AppSettings("dataMaxLen")) Then
            mIMaxLen = CInt(System.Configuration.ConfigurationManager.AppSettings("dataMaxLen"))
        End If
        '大标题table的style——nowrap属性
        If Not System.Configuration.ConfigurationManager.AppSettings("HeaderStyleWrap") Is Nothing _
            AndAlso IsNumeric(System.Configuration.ConfigurationManager.AppSettings("HeaderStyleWrap")) Then

            ' A numeric HeaderStyleWrap of 0 sets mbStyleWrap True and lets headers wrap. Any
            ' other number, such as 1, leaves it False, and header cells get nowrap.
            mbStyleWrap = (CDbl(System.Configuration.ConfigurationManager.AppSettings("HeaderStyleWrap")) = 0)
        End If
        mbCanExport = (getSettings("exprotExlToLocal", 0) <> 0)  ' 读取配置
        ' The style must be in session here, because its selected colour and alternating flag are
        ' read at once.
        thisstyle = Session("GridStyleStructure")
        selbgcolor = thisstyle.thselBgColor

        turnflag = thisstyle.turnflag
        ' On the first request, the page index, condition flag and main sort are seeded. DataCond
        ' is cleared unless the query string says ifHasCond=1, so a stale filter is not applied to
        ' an unfiltered visit.
        If Not Page.IsPostBack Then
            If Not mRm Is Nothing Then : Page.DataBind() : End If
            Me.ViewState("CurrentPageIndex") = 0
            Me.ViewState("ifHasCond") = Request.QueryString("ifHasCond")
            Me.ViewState("sortdbGrid1") = ""
            If Me.ViewState("ifHasCond") <> "1" Then Session("DataCond") = ""
            ' Both branches stop before building the grid when there is no connection in session,
            ' after reporting the error.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
        Else
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                Exit Sub
            End If
        End If
        ' Runs on every request, postbacks included. The dynamic lock, delete and sort controls
        ' are recreated before event handling this way, so their events can fire. Handlers that
        ' change state call setdbgrid again afterwards.
        setdbgrid(Session("repref"))
    End Sub

    ''' <summary>
    ''' Builds the whole display for one report. It loads the table set, fetches one page of the
    ''' main table with the current filter and sort, binds it, prunes the buttons, checks export
    ''' rights and adds a detail grid per extra table. Failures and empty results jump to noData,
    ''' which resets the pager and hides the grid.
    ''' </summary>
    Public Sub setdbgrid(ByVal repref As String)
        Dim bPrint As Boolean, bPopList As Boolean
        m_bHasWi = False
        ' Recomputed on each build, because the cell offsets in adjustMenu and grid_itemDataBound
        ' depend on it.
        miFixCol = dbGrid1.Columns.Count
        ' A "TW" flag skips the query and shows the empty state.
        If Session("flag") = "TW" Then
            GoTo noData
        End If

        Dim I As Integer
        Dim ltab As ESxlTable, lTab2 As ESxlTable
        Dim sCond As String
        Dim tmp As New ESTmp
        tmp.conn(thisConn.m_state, Nothing)
        ' miMultiUpd keeps -1 only for the "TR" flag.
        If Session("flag") <> "TR" Then
            miMultiUpd = 0
        End If

        ' 得到表集合
        If getTabs_(Me, m_oTabs, thisConn, repref, 0) = False Then
            GoTo noData
        End If

        Dim rs As IRecordset                     '用于保存查询到的记录集
        Dim sTitleColsInC As String    '构造datagrid过程中输出的信息


        ' 判断是否有 主子表，如果没有则不显示表名
        If (m_oTabs.Count = 0) Then Exit Sub
        ' Column 2 holds the detail button, which means nothing when there are no subsidiary
        ' tables.
        If (m_oTabs.Count = 1) Then dbGrid1.Columns(2).Visible = False

        ' 处理主表
        I = 1
        ltab = m_oTabs.Item(1)


        With lbl1
            ' The alias is shown when non-empty, otherwise the table name.
            .Text = "[ " & IIf(((ltab.Alias) <> ""), ltab.Alias, ltab.Name) & " ]"
            .Attributes.Add("align", "left")
            .ForeColor = Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With

        ' Splits the stored main-grid sort, for example "Name desc", into sOrdByFld and iOrdBy for
        ' GetData.
        getOrderInfo(Me.ViewState("sortdbGrid1"), sOrdByFld, iOrdBy)
        Dim PageSize As Integer = thisstyle.pageSize
        sCond = ""

        ' The filter from dataCond.aspx is applied only when this visit was opened with
        ' ifHasCond=1. ReplaceFilterFlds rewrites the session condition for the table set, and a
        ' non-zero errNumber aborts to noData.
        If Me.ViewState("ifHasCond") = "1" Then
            sCond = m_oTabs.ReplaceFilterFlds(Session("DataCond"), False)
            If m_oTabs.errNumber Then
                ' Subtracting vbObjectError turns the COM-style error number into the small code
                ' passed to errDebug. The same pattern is used throughout.
                errWindow.errDebug(Me, m_oTabs.errNumber - vbObjectError, m_oTabs.errDescription, True)
                GoTo noData
            End If
        End If

        Dim sLinkFld As String = GetShowField(Me, thisConn, "report")
        Dim sGrpFilter As String = Session("grpFilter")
        If sGrpFilter Is Nothing Then sGrpFilter = ""
        Dim lTotalCount As Integer = 0
        ' Requests one page, using the page size and 1-based page number (index 2 gives page 3),
        ' with the filter and order above. sTitleColsInC and lTotalCount are read afterwards as
        ' outputs of this call.
        rs = ltab.GetData(thisConn.m_state.userId, sGrpFilter, "", 0, PageSize, Me.ViewState("CurrentPageIndex") + 1, sCond, sLinkFld, CESEnum_wiState.wistateNothing, CESEnum_wiState1.ws1None, "", sTitleColsInC, sOrdByFld, iOrdBy, lTotalCount)
        If ltab.errNumber <> 0 Then
            errWindow.errDebug(Me, ltab.errNumber - vbObjectError, ltab.errDescription, True)
            GoTo noData
        End If
        ' An empty page goes to noData, which hides the grid and shows a record count of 0.
        If (rs.EOF OrElse rs.BOF) Then
            rs = Nothing
            GoTo noData
        End If
        ' If the query did not report a total, the recordset's own count is used for paging.
        If lTotalCount = 0 Then lTotalCount = rs.totalCount
        showGrid(dbGrid1, rs, sTitleColsInC, lTotalCount)
        rs = Nothing
        adjustMenu()
        If mbCanExport Then
            Dim oACm As New ESACMgr
            oACm.connect(thisConn.m_state, Nothing)
            ' UserTmpAcl sets bPrint, and with it whether the checkbox column and the export
            ' control stay visible.
            oACm.UserTmpAcl(thisConn.m_state.userId, Session("repref"), bPrint, bPopList, False)
        End If
        If Not bPrint Then
            dbGrid1.Columns(0).Visible = False
            export.Visible = False
        End If

        ' Detail grids are added to panelMain on every build, so the old ones are removed first to
        ' avoid duplicates.
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If
        '显示从表信息
        '添加第二个表开始的表： 利用table选择从表，不停的添加
        If (m_oTabs.Count() <= 1) Then Exit Sub

        For I = 2 To m_oTabs.Count()
            lTab2 = m_oTabs.Item(I)
            ' Each detail table is filtered by the rcId cell of the selected main row. showGrid
            ' makes sure a row is selected whenever the page has rows.
            newDetailTable(lTab2, dbGrid1.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text)
        Next

        Exit Sub
' Shared empty state. It shows zero records, a single page and page index 0, hides the grid and
' export, and clears the detail panel.
noData:
        ' 将数据列表清除
        dbGrid1.Visible = False
        lblRecordNum.Text = 0
        Me.ViewState("PageCount") = 1
        Me.ViewState("CurrentPageIndex") = 0
        ShowButton()
        If panelMain.Controls.Count > 0 Then
            panelMain.Controls.Clear()
        End If

        '没有任何数据时，隐藏新增按钮
        If Me.ViewState("ifHasCond") <> "1" Then btnGotoCond.Visible = False

        '没有数据时，隐藏导出表格按钮
        export.Visible = False
    End Sub

    '绑定数据
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As IRecordset, ByVal hiddenCols As String, ByVal lRecordNum As Integer)
        ' Turns the recordset into a DataTable and binds it to g. Along the way it sets
        ' thisColIndex, the page count, link texts, width and alternating colours, then hides the
        ' title columns. Any exception resets the pager to one empty page instead of propagating.
        If rs.EOF Then Exit Sub
        Dim i As Integer, j As Integer

        Dim thisField As String = ""
        ' 保存查询的结果中，隐藏域所在的列
        '  sColNames:  保存最后查询到的各字段名
        Dim sColNames As String = ""
        Try
            ' 设置隐藏列，标题栏中有隐藏图案
            hiddenCols = GetHiddenCols(rs, thisColIndex, hiddenCols, True, lRecordNum)

            ' 将隐藏域拼装到sColNames 中
            sColNames = hiddenCols
            ViewState("thisColIndex") = Me.thisColIndex

            ' 根据数据源生成新的结构
            Dim dtb As New DataTable
            ' The columns keep DataTable's default String type. Every value in the main grid is
            ' therefore bound as text, unlike newDetailTable, which types date and number columns.
            For i = 0 To rs.FieldCount - 1
                thisField = rs.FieldName(i)
                dtb.Columns.Add(thisField)
                dtb.Columns(dtb.Columns.Count - 1).AllowDBNull = True
            Next
            ' A row set with a wiId column links column 3 through "_wiId". Process admins get an
            ' extra delProc column and admins a lock column. Both go at the end, which is why
            ' adjustMenu takes the last cell for lock and the one before it for delProc when both
            ' exist.
            If thisColIndex.wiId > 0 Then
                CType(g.Columns(3), HyperLinkColumn).DataNavigateUrlField = "_wiId"

                If thisConn.m_login.isProcessAdmin Then
                    dtb.Columns.Add("delProc")
                End If
            End If
            If thisConn.m_login.isAdmin Then dtb.Columns.Add("lock")


            Dim PageSize As Integer = thisstyle.pageSize
            lblRecordNum.Text = lRecordNum
            ' PageCount = max(1, ceil(records / pageSize)). With 45 records and page size 20, that
            ' gives 3, and 0 records still give 1. A stored index past the last page (for example
            ' 5 with PageCount 3) is pulled back to 2.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / PageSize))
            If (Me.ViewState("CurrentPageIndex") + 1 > Me.ViewState("PageCount")) Then
                Me.ViewState("CurrentPageIndex") = Me.ViewState("PageCount") - 1
            End If

            Dim dr As DataRow
            Dim thisValue As Object
            i = 0
            ' Type-4 fields are handled as dates here. A value whose date part is the OLE
            ' Automation zero date (30 Dec 1899) is a time of day only, so 08:05:00 on it is shown
            ' as "8:5:0". Other dates are converted with CStr.
            Dim midDate As New Date(1899, 12, 30)
            While Not (rs.EOF Or rs.BOF)
                dr = dtb.NewRow
                For j = 0 To rs.FieldCount - 1
                    thisValue = rs.Fields(j)
                    If thisValue IsNot System.DBNull.Value AndAlso rs.FieldType(j) = 4 Then
                        If CDate(thisValue).Date = midDate Then
                            thisValue = Format(CDate(thisValue), "H:m:s")
                        End If
                        thisValue = CStr(thisValue)
                    End If
                    dr.Item(j) = thisValue
                    ' 判断该项是否标志了已有工作项目
                    If j = thisColIndex.wiId Then
                        ' A single row with a work-item id is enough to set m_bHasWi for the page.
                        If Not IsDBNull(thisValue) AndAlso thisValue <> "" Then
                            m_bHasWi = True
                        End If
                    End If
                Next
                dtb.Rows.Add(dr)
                rs.moveNext()
                i = i + 1
            End While
            ' 创建查询结果显示的 主datagrid
            Dim dv As New DataView(dtb)
            With g
                ' The link texts of columns 2 to 8 come from the same resource strings that
                ' grid_itemDataBound compares against to assign element ids. If one changes, the
                ' other must follow.
                CType(.Columns(2), ButtonColumn).Text = mRm.GetString("S00086")
                CType(.Columns(3), HyperLinkColumn).Text = mRm.GetString("S00274")
                CType(.Columns(4), ButtonColumn).Text = mRm.GetString("S00047")
                CType(.Columns(5), ButtonColumn).Text = mRm.GetString("S00089")
                CType(.Columns(6), ButtonColumn).Text = mRm.GetString("S00644")
                CType(.Columns(7), ButtonColumn).Text = mRm.GetString("S00216")
                CType(.Columns(8), ButtonColumn).Text = mRm.GetString("S00087")

                DataStyleSet(g)
                .DataSource = dv
                .PageSize = PageSize
                ' The handler is attached on each build to this request's grid instance, before
                ' DataBind raises ItemDataBound.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()

                ' setHWeight "1" gives a fixed 96% width. Otherwise the width is the largest row
                ' byte count times (font size - 1), for the header and item fonts, and the larger
                ' of the two is used. Example: 120 bytes with header size 12 and item size 9 gives
                ' 1320 against 960, so the width is 1320.
                If thisstyle.setHWeight = "1" Then
                    .Width = Unit.Parse("96%")
                Else
                    '记录数组varrayList中最宽的记录数量
                    Dim Strmax As Integer = 0
                    For i = 0 To varrayList.Count - 1
                        If Val(varrayList.Item(i)) > Strmax Then
                            Strmax = Val(varrayList.Item(i))
                        End If
                    Next
                    '账号名字体
                    Dim thbgFontSize As Integer = Strmax * (Val(thisstyle.thbgFontSize) - 1)
                    '记录字体
                    Dim HbgFontSize As Integer = (Strmax * (Val(thisstyle.Hbgfontsize) - 1))
                    If thbgFontSize > HbgFontSize Then
                        .Width = Unit.Parse(thbgFontSize.ToString)
                    Else
                        .Width = Unit.Parse(HbgFontSize.ToString)
                    End If
                End If
                If .AllowSorting Then setGridHeaderText(g, Me.ViewState("sortdbGrid1"))
                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;" & _
                "border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With

        Catch ex0 As XmlException
            errWindow.errDebug(Me, ex0.LineNumber, ex0.Message, True)
            lblRecordNum.Text = 0
            Me.ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
            lblRecordNum.Text = 0
            Me.ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        End Try
        ' Alternating colours are applied after binding. That is also why grid_itemDataBound adds
        ' no hover script when turnflag is "1".
        If turnflag = "1" Then
            Dim iCount As Integer
            iCount = g.Items.Count()
            For intI As Integer = 0 To iCount - 1
                If intI Mod 2 = 0 Then
                    g.Items(intI).BackColor = Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items(intI).BackColor = Color.FromName(thisstyle.turnColor2)
                End If
            Next
        End If

        ShowButton()
        ' Selects the first row when nothing is selected, or when the old index is past the rows
        ' of a shorter page. The detail grids in setdbgrid read SelectedItem.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then g.SelectedIndex = 0
        If g.SelectedIndex > g.Items.Count - 1 Then g.SelectedIndex = 0

        setGridHiddenCols(g, hiddenCols, 0)
    End Sub

    ''' <summary>
    ''' Walks dbGrid1's rows after binding. It hides the header text of the lock and delProc cells
    ''' and decides, per row, which of the proc, redo, undo, update and delete buttons remain. Each
    ''' of those columns is shown only if at least one row kept its button. Finally, consecutive
    ''' rows with the same rcId are merged with RowSpan.
    ''' </summary>
    Public Sub adjustMenu()
        If dbGrid1.Items.Count = 0 Then Exit Sub

        Dim bSelectAll As Boolean, bOp As Boolean, bRs As Boolean
        Dim bDoUpdate As Boolean, bDoDelete As Boolean
        Dim bHasWi As Boolean = False, bHasDo As Boolean = False
        Dim bHasUpdate As Boolean = False, bHasDel As Boolean = False
        Dim bHasOpen As Boolean = False
        Dim iLocked As Integer
        Dim iHasWi As Integer
        Dim bWi As Boolean
        Dim iWiIdCol As Integer, iMenuCol As Integer
        Dim bShowMenu As Boolean = False
        Dim bIsDaiban As Boolean ' 是否代办工作
        ' 如果在线编辑状态下，需要增加图片列
        bSelectAll = Session("flag").ToString.Substring(0, 1) = "T" And thisConn.m_login.isAdmin
        Dim sMenId As String = ""
        iMenuCol = -1      ' 附件、文档、表单、历史、更多
        Dim bCanDel As Boolean
        Dim bCanDoProc As Boolean

        Dim j As Integer
        Dim item As DataGridItem
        For Each item In dbGrid1.Controls(0).Controls
            If item.ItemType = ListItemType.Header Then
                If bSelectAll Then
                    ' The lock column is the last cell. When both extra columns exist, delProc is
                    ' the one before it, mirroring the order in which showGrid adds them.
                    iMenuCol = item.Cells.Count - 1
                    Dim thisCell As TableCell = item.Cells(iMenuCol)
                    thisCell.Controls.Clear()
                    thisCell.Text = mRm.GetString("S00303")
                    thisCell.Style.Add("display", "none")
                End If
                '如果有工作项目，则需要显示删除菜单项
                If thisConn.m_login.isProcessAdmin And thisColIndex.wiId > 0 Then
                    iWiIdCol = CInt(IIf(bSelectAll, item.Cells.Count - 2, item.Cells.Count - 1))
                    Dim thisCell As TableCell = item.Cells(iWiIdCol)
                    thisCell.Controls.Clear()
                    thisCell.Text = mRm.GetString("S00307")
                    thisCell.Style.Add("display", "none")
                End If
            ElseIf item.ItemType = ListItemType.Item Or item.ItemType = ListItemType.AlternatingItem Or item.ItemType = ListItemType.SelectedItem Then
                bWi = False : bRs = False : bOp = False : bDoUpdate = False : bDoDelete = False

                ' Cell text is converted implicitly to the integer lock state, which chooses the
                ' lock/open link and which actions are allowed.
                iLocked = item.Cells(thisColIndex.lockState + miFixCol).Text


                ' DataGrid renders an empty value as "&nbsp;", so both forms mean no work item.
                If item.Cells(thisColIndex.wiId + miFixCol).Text = "" OrElse item.Cells(thisColIndex.wiId + miFixCol).Text = "&nbsp;" Then
                    iHasWi = 0
                Else
                    iHasWi = 1
                End If
                bIsDaiban = iHasWi
                ' 未锁定且有工作项目也可以打开（防止进行8室申请的撤销操作死循环），只要状态为已接受，可恢复过程
                '          13创建  41完成； 0 未接受（撤回后的状态） 32已接受  20否决
                bCanDoProc = (iLocked = 0 Or iLocked = 3 Or iLocked = 4)
                bWi = bIsDaiban

                ' A row without a work item gets update and delete from its canUpdate and
                ' CanDelete cells (any value but 0 enables). A row with one gets redo and undo
                ' only when its lstFiller is the current user, plus delete when isFirst is "2".
                If Not bIsDaiban Then
                    '如果没有处理完，可以撤回过程，否则就不能
                    If bCanDoProc Then
                        bDoUpdate = Not (item.Cells(thisColIndex.canUpdate + miFixCol).Text = 0)
                        bDoDelete = Not (item.Cells(thisColIndex.CanDelete + miFixCol).Text = 0)
                    End If
                Else
                    If bIsDaiban AndAlso (bCanDoProc And item.Cells(thisColIndex.lstFiller + miFixCol).Text = thisConn.m_state.userId) Then
                        bRs = True : bOp = True
                        '删除过程条件：自己是该过程起始状态的处理人员(lstfiller=userid and firstState=2)
                        If item.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                            bDoDelete = True
                        End If
                    End If
                End If

                bShowMenu = True
                ' An admin gets a "lock" link when the row allows actions, or an "open" link
                ' otherwise, carrying rcId as its argument. Its element id is the command name
                ' plus the row index, for example "lock-3". A row showing "open" also loses the
                ' delProc link below.
                If bSelectAll Then
                    Dim lnkLock As New LinkButton
                    lnkLock.ForeColor = Color.FromName(thisstyle.HbgFontColor)
                    If bCanDoProc Then
                        lnkLock.Text = mRm.GetString("S00297")
                        lnkLock.CommandName = "lock"
                        bShowMenu = True
                    Else
                        lnkLock.Text = mRm.GetString("S00298")
                        lnkLock.CommandName = "open"
                        bShowMenu = False
                    End If
                    lnkLock.CommandArgument = item.Cells(thisColIndex.rcId + miFixCol).Text
                    lnkLock.Attributes.Add("id", lnkLock.CommandName & "-" & item.ItemIndex.ToString)
                    item.Cells(iMenuCol).Attributes.Add("menuId", lnkLock.CommandName)
                    With item.Cells(iMenuCol).Controls
                        .Clear()
                        .Add(lnkLock)
                        ' The handler is attached every time the grid is rebuilt. The rebuild in
                        ' Page_Load therefore lets a posted-back click reach lockApp.
                        AddHandler lnkLock.Command, AddressOf lockApp
                    End With
                End If
                If iMenuCol > 0 Then item.Cells(iMenuCol).Style.Add("display", "none")

                ' The delProc link appears only on work-item rows, for process admins, and when
                ' the row did not get the "open" lock link. The client confirm lets the user
                ' cancel the postback.
                bCanDel = bIsDaiban And thisConn.m_login.isProcessAdmin
                If bCanDel And bShowMenu Then
                    Dim lnkDelProc As New LinkButton
                    lnkDelProc.Text = mRm.GetString("S00307")
                    lnkDelProc.CommandName = "delProc"
                    lnkDelProc.ForeColor = Color.FromName(thisstyle.HbgFontColor)
                    lnkDelProc.Attributes.Add("onclick", "javascript:return confirm(""" & mRm.GetString("S00306") & """)")
                    lnkDelProc.Attributes.Add("id", "delProc-" & item.ItemIndex.ToString)
                    item.Cells(iWiIdCol).Attributes.Add("menuId", lnkDelProc.CommandName)
                    With item.Cells(iWiIdCol).Controls
                        .Clear()
                        .Add(lnkDelProc)
                    End With
                End If
                If iWiIdCol > 0 Then item.Cells(iWiIdCol).Style.Add("display", "none")

                Dim tmpTab As New ESTmp
                tmpTab.conn(thisConn.m_state, Nothing)
                Dim bCan As Boolean
                ' The report's WebFillable setting is looked up once per row. If the lookup fails,
                ' bCan stays False, so redo, undo and update are removed from that row.
                If Not tmpTab.GetOne(Session("repref"), 1) Then
                    errWindow.errDebug(Me, tmpTab.errNumber, tmpTab.errDescription, True)
                Else
                    bCan = (tmpTab.Prop.WebFillable <> 0)
                End If

                If Not bWi Then
                    ' Clearing the controls empties the cell but keeps it, so the row layout stays
                    ' aligned. Whole columns are hidden after the loop from the aggregate flags.
                    item.Cells(colHeader.proc).Controls.Clear()
                Else
                    bHasWi = True
                End If

                If Not bRs Or Not bCan Then
                    item.Cells(colHeader.redo).Controls.Clear()
                Else
                    bHasDo = True
                End If
                If Not bOp Or Not bCan Then
                    item.Cells(colHeader.undo).Controls.Clear()
                Else
                    bHasOpen = True
                End If
                If Not bDoUpdate Or Not bCan Then
                    item.Cells(colHeader.update).Controls.Clear()
                Else
                    bHasUpdate = True
                End If
                If Not bDoDelete Then
                    item.Cells(colHeader.delete).Controls.Clear()
                Else
                    bHasDel = True
                End If
            End If
        Next
        ' When no row kept a process button, the wiId data column is hidden as well. Its position
        ' is converted back to a field index by subtracting miFixCol.
        If Not bHasWi Then setGridHiddenCols(dbGrid1, iWiIdCol - miFixCol, 0)
        dbGrid1.Columns(colHeader.proc).Visible = bHasWi
        dbGrid1.Columns(colHeader.redo).Visible = bHasDo
        dbGrid1.Columns(colHeader.undo).Visible = bHasOpen
        dbGrid1.Columns(colHeader.update).Visible = bHasUpdate
        dbGrid1.Columns(colHeader.delete).Visible = bHasDel

        ' 隐藏重复数据
        Dim sRcIdBefore As String = "", sRcId As String = ""
        Dim irowbegin As Integer = 0
        Dim u As Integer = 0
        ' Merges runs of equal rcId. For rows A, A, A, B, the first A's declared cells (plus the
        ' lock and delProc cells when used) get RowSpan 3, and the next two A rows have those
        ' cells hidden. B starts a new run. Only adjacent rows are merged, and empty rcIds never
        ' merge.
        For Each item In dbGrid1.Items
            sRcId = item.Cells(thisColIndex.rcId + miFixCol).Text
            ' 如果本行数据与上行数据在 rcId列相同，则隐藏掉
            If sRcId = sRcIdBefore And sRcId <> "" Then

                ' 隐藏主记录表
                For j = 0 To dbGrid1.Columns.Count - 1
                    '隐藏当前单元格
                    item.Cells(j).Visible = False
                    '将前一行的同列单元格的跨行属性自加1
                    dbGrid1.Items(irowbegin).Cells(j).RowSpan = Math.Max(1, dbGrid1.Items(irowbegin).Cells(j).RowSpan) + 1

                Next
                If bSelectAll Then
                    '隐藏按钮列
                    item.Cells(iMenuCol).Visible = False
                    '将前一行的同列单元格的跨行属性自加1
                    dbGrid1.Items(irowbegin).Cells(iMenuCol).RowSpan = Math.Max(1, dbGrid1.Items(irowbegin).Cells(iMenuCol).RowSpan) + 1
                End If
                '判断是否删除权限
                If bCanDel Then
                    '隐藏删除列
                    item.Cells(iWiIdCol).Visible = False
                    '将前一行的同列单元格的跨行属性自加1
                    dbGrid1.Items(irowbegin).Cells(iWiIdCol).RowSpan = Math.Max(1, dbGrid1.Items(irowbegin).Cells(iWiIdCol).RowSpan) + 1
                End If
            Else    ' 不同行数据，记录下该过程的起始rcid
                ' A new rcId starts a run: its row index becomes the anchor whose RowSpan later
                ' duplicates extend.
                sRcIdBefore = sRcId
                irowbegin = u
            End If
            u = u + 1
        Next
    End Sub

    ''' <summary>
    ''' Adds a caption and an unpaged, sortable, auto-column grid for one subsidiary table, limited
    ''' to rows belonging to rcId. The grid is sorted in memory through the DataView. On a query
    ''' error the detail panel is cleared and the main grid hidden. With no rows, the caption is
    ''' taken back out and nothing is added.
    ''' </summary>
    Public Sub newDetailTable(ByVal Tab As ESxlTable, ByVal rcId As String)

        '显示从表信息
        '添加第二个表开始的表： 利用table选择从表，不停的添加
        Dim tabColIndex As colIndex
        Dim lbl As New Label
        With lbl
            ' The caption ID uses the table id, so each detail table's caption is unique within
            ' panelMain.
            .ID = "lbl" & Tab.Id
            .Text = "[ " & IIf(((Tab.Alias) <> ""), Tab.Alias, Tab.Name) & " ]"
            .Font.Bold = True
            .Attributes.Add("align", "left")
            .ForeColor = Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With

        panelMain.Controls.Add(lbl)
        Dim dbGrid_Two As New DataGrid
        ' The sort key is created empty on first use, so getOrderInfo and the DataView always get
        ' a string.
        If Me.ViewState("sortdbGrid" & Tab.Id) Is Nothing Then Me.ViewState("sortdbGrid" & Tab.Id) = ""

        getOrderInfo(Me.ViewState("sortdbGrid" & Tab.Id), sOrdByFld, iOrdBy)
        Dim rs As IRecordset
        Dim sCond As String = ""
        Dim sTitleColsInC As String
        ' Fetches every linked row in one call: rcId is the filter, the page size is 0 and the
        ' page is 1. No group filter or extra condition is applied.
        rs = Tab.GetData(thisConn.m_state.userId, Nothing, rcId, 0, 0, 1, "", "", CESEnum_wiState.wistateNothing, CESEnum_wiState1.ws1None, "", sTitleColsInC, sOrdByFld, iOrdBy, 0)
        ' Error code 4220 (after removing vbObjectError) is not reported and falls through to the
        ' empty-result check.
        If Tab.errNumber <> 0 AndAlso Tab.errNumber - vbObjectError <> 4220 Then
            errWindow.errDebug(Me, Tab.errNumber - vbObjectError, Tab.errDescription, True)
            dbGrid1.Visible = False
            If panelMain.Controls.Count > 0 Then
                panelMain.Controls.Clear()
            End If
            Exit Sub
        ElseIf (rs.EOF OrElse rs.BOF) Then
            panelMain.Controls.Remove(lbl)
            Exit Sub
        End If
        Dim dtb As New DataTable
        Dim i As Integer
        For i = 0 To rs.FieldCount - 1
            dtb.Columns.Add(rs.FieldName(i))
            dtb.Columns(dtb.Columns.Count - 1).AllowDBNull = True
            ' Type-4 columns become DateTime and type-3 columns Double. The DataView sort then
            ' orders them by value rather than as text, and the string values written below are
            ' converted by the DataTable into those types.
            If rs.FieldType(i) = 4 Then
                dtb.Columns(dtb.Columns.Count - 1).DataType = Type.GetType("System.DateTime")
            ElseIf rs.FieldType(i) = 3 Then
                dtb.Columns(dtb.Columns.Count - 1).DataType = Type.GetType("System.Double")
            End If
        Next
        Dim dr As DataRow
        While Not (rs.EOF Or rs.BOF)
            dr = dtb.NewRow
            For i = 0 To rs.FieldCount - 1
                If IsDBNull(rs.Fields(i)) Then
                    dr.Item(i) = System.DBNull.Value
                Else
                    dr.Item(i) = rs.Fields(i).ToString
                End If

            Next
            dtb.Rows.Add(dr)
            rs.moveNext()
        End While
        Dim dv As New DataView(dtb)
        ' The stored string, for example "Amount desc", is used directly as the DataView sort. An
        ' empty string leaves the rows in query order.
        dv.Sort = Me.ViewState("sortdbGrid" & Tab.Id)
        If dv.Count = 0 Then GoTo lableEnd
        Try
            With dbGrid_Two
                ' The ID "dbGrid" + table id gives dataGridSort the same ViewState key used above.
                ' It also tells grid_itemDataBound this is not dbGrid1, so no button-column offset
                ' applies.
                .ID = "dbGrid" & Tab.Id
                .AllowPaging = False
                .AllowSorting = True
                .AutoGenerateColumns = True
                .CellPadding = 3
                .CellSpacing = 0
                .BorderWidth = Unit.Pixel(1)

                DataStyleSet(dbGrid_Two)
                .DataSource = dv
                '绑定每行数据时调用的函数，用于按钮设置等
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound

                .DataBind()

                If .AllowSorting Then
                    setGridHeaderText(dbGrid_Two, Me.ViewState("sortdbGrid" & Tab.Id))
                End If

                ' The sort handler is attached on each rebuild, so a sort postback finds it on the
                ' grid recreated in Page_Load.
                AddHandler .SortCommand, AddressOf dataGridSort

                .Attributes.Add("style", "margin-top: 5px;margin-bottom: 10px;margin-left:20px;border:1px;" & _
                        "border-top:1px #666 solid;border-right:1px #666 solid;" & _
                        "border-left:1px #666 solid;")
            End With
        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
        End Try
        ' The grid is added even when binding threw, after the error has been reported.
        panelMain.Controls.Add(dbGrid_Two)
        Dim hiddenCols As String = sTitleColsInC
        Dim lRecordNum As Long = 0
        hiddenCols = GetHiddenCols(rs, tabColIndex, hiddenCols, False, lRecordNum)
        If hiddenCols.Length > 0 Then
            ' Title columns returned by GetHiddenCols are hidden only when the list is non-empty.
            setGridHiddenCols(dbGrid_Two, hiddenCols, 0)
        End If
lableEnd:
    End Sub

    Private Sub dbgrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbGrid1.SelectedIndexChanged
        ' Rebuilding after a selection change makes the detail grids follow the newly selected
        ' row's rcId.
        setdbgrid(Session("repref"))
    End Sub

    Private Sub btnGotoCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoCond.Click
        '获取查询条件的值
        Response.Redirect("dataCond.aspx?aepUrl=" & aepUrl)
    End Sub

    ''' <summary>
    ''' Deletes the row's work item through RepearWorkItem when it has one, otherwise the record
    ''' through deleteCase. Either path must succeed before the grid is rebuilt and the action
    ''' logged. sRet carries deleteCase's description into the log and stays empty for work items.
    ''' </summary>
    Private Sub dbgrid1_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.DeleteCommand
        ' thisColIndex is reloaded because the cell lookups below depend on it.
        If Not Me.ViewState("thisColIndex") Is Nothing Then Me.thisColIndex = Me.ViewState("thisColIndex")

        Dim bSucc As Boolean, sWid As String, sRcId As String

        Dim sRet As String = ""
        Try
            sWid = e.Item.Cells(thisColIndex.wiId + miFixCol).Text
            sRcId = e.Item.Cells(thisColIndex.rcId + miFixCol).Text

            If Not ((sWid = "") Or (sWid = "&nbsp;")) Then
                Dim oEsm As New ESM
                oEsm.connect(thisConn.m_state, Nothing, True)

                bSucc = oEsm.RepearWorkItem(sWid, True, "")
                If Not bSucc Then
                    Dim sRepMsg As String = "删除失败。"
                    If oEsm.errNumber Then
                        sRepMsg = oEsm.errDescription
                    End If
                    errWindow.errDebug(Me, oEsm.errNumber - vbObjectError, sRepMsg, True)
                    Exit Sub
                End If

            Else
                bSucc = deleteCase(sRcId, sRet)
                If Not bSucc Then Exit Sub
            End If

            setdbgrid(Session("repref"))
            AddLog(thisConn, mRm.GetString("S00290") & " - " & mRm.GetString("S00183"), sRet)
        Catch ec As System.Runtime.InteropServices.COMException
            ' COM errors report their HRESULT and the failing member's declaring type and name.
            errWindow.errDebug(Me, ec.ErrorCode, ec.TargetSite.DeclaringType.FullName & "." & ec.TargetSite.Name & ": " & ec.Message, True)
        Catch e4 As Exception
            errWindow.errDebug(Me, -934, e4.Message & e4.TargetSite.Name, True)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the record only when checkState succeeds, reports it marked and reports it not
    ''' repearable. Each refusal shows its own error (817, or 823 with the raisor name) and returns
    ''' False. True is returned only after CaseDelete succeeds, so the caller only needs to stop on
    ''' False.
    ''' </summary>
    Private Function deleteCase(ByVal sRcId As String, ByRef sDesc As String) As Boolean
        Dim caseRepearable As Boolean, bMarked As Boolean
        If sRcId = "" Then
            Return False
        End If

        Dim m_case As ESRepCase = New ESRepCase
        m_case.connect(thisConn.m_state)
        Dim oEsm As ESM
        Dim sRaisorName As String = ""
        ' checkState fills caseRepearable, sRaisorName, the description sDesc and bMarked for the
        ' rules below.
        If Not m_case.checkState(sRcId, Nothing, Nothing, Nothing, caseRepearable, sRaisorName, sDesc, thisConn.m_state.userId, bMarked) Then
            errWindow.errDebug(Me, m_case.errNumber - vbObjectError, m_case.errDescription, True)
            Return False
        End If

        If Not bMarked Then
            errWindow.errDebug(Me, 817, mRm.GetString("S00309"), True)
            Return False
        End If

        If caseRepearable Then
            errWindow.errDebug(Me, 823, rmFunc(mRm.GetString("S00233"), sRaisorName), True)
            Return False
        Else
            oEsm = New ESM
            oEsm.connect(thisConn.m_state, Nothing, True)
            If Not oEsm.CaseDelete(sRcId, Session("repref"), Nothing) Then
                errWindow.errDebug(Me, oEsm.errNumber - vbObjectError, oEsm.errDescription, True)
                oEsm = Nothing
                Return False
            End If
            Return True
        End If
    End Function
    ''' <summary>
    ''' Runs for every item of dbGrid1 and of each detail grid. It styles cells, tags the known
    ''' command links with ids for the client menu and styles the header. On data rows it adds
    ''' confirm prompts, open/update links and hover scripts, shortens long values, records the
    ''' row's byte width and HTML-encodes plain text.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If CType(sender, DataGrid).ID.ToLower = "dbgrid1" Then
            ' Cell 1 (rcId) of the main grid is hidden on the client with display:none but still
            ' renders, so its value stays readable server-side.
            e.Item.Cells(1).Style.Add("display", "none")
        End If
        Dim i As Long, iCnt3 As Long
        iCnt3 = e.Item.Cells.Count
        For i = 0 To iCnt3 - 1
            With e.Item.Cells(i)
                ' 设置单元格内容的字体样式、大小、字形
                .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                .Style.Add("color", thisstyle.HbgFontColor)
                ' 如果按钮单元格，则需要为按钮设置id属性，以便于下面根据id属性值显示菜单
                Dim sId As String = "", sText As String = ""
                If .Controls.Count > 0 Then
                    ' 注：在这里，ctrlTmp与 e.Item.Cells(0).Controls(0) 不能用相互等号进行比较，
                    '    所以此处不能用 ”ctrlTmp = e.Item.Cells(0).Controls(0)“去判断是btn等
                    Dim ctrlTmp As Object = .Controls(0)
                    ' The link type is matched by name, case-insensitively, so both plain
                    ' LinkButton and DataGrid's own link button class get the item font and
                    ' colour.
                    If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 _
                        Or String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                        CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                        sText = CType(.Controls(0), LinkButton).Text
                    ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                        CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                        sText = CType(.Controls(0), HyperLink).Text
                    End If

                    ' The link text is matched against the resource strings set in showGrid and
                    ' adjustMenu. A match gives the control an id such as "reDo-4" and the cell a
                    ' menuId for the client menu.
                    Select Case sText
                        Case mRm.GetString("S00047") : sId = "openLnk"
                        Case mRm.GetString("S00089") : sId = "reDo"
                        Case mRm.GetString("S00644") : sId = "unDo"
                        Case mRm.GetString("S00216") : sId = "update"
                        Case mRm.GetString("S00087") : sId = "delete"
                        Case mRm.GetString("S00086") : sId = "detail"
                        Case mRm.GetString("S00274") : sId = "proc"
                        Case mRm.GetString("S00307") : sId = "delProc"
                    End Select

                    If sId.Length > 0 Then
                        ctrlTmp.Attributes.Add("id", sId & "-" & e.Item.ItemIndex.ToString)
                        .Attributes.Add("menuId", sId)
                    End If
                End If

            End With
        Next

        ' Items with no DataItem are the header, footer or pager. They get the header font, and
        ' nowrap unless mbStyleWrap is set.
        If e.Item.DataItem Is Nothing Then        '判断是否是标题栏
            iCnt3 = e.Item.Cells.Count
            For i = 0 To iCnt3 - 1
                With e.Item.Cells(i)
                    ' 设置标题栏的字体样式
                    .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                    .Style.Add("color", thisstyle.thbgFontColor)
                    If .Controls.Count > 0 Then
                        If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 _
                            Or String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                            CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.thbgFontColor)
                        ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                            CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.thbgFontColor)
                        End If
                    End If
                End With
            Next
            ' 头部标题栏不换行
            If Not mbStyleWrap Then
                iCnt3 = e.Item.Cells.Count
                For i = 0 To iCnt3 - 1
                    With e.Item.Cells(i)
                        .Attributes.Remove("nowrap")
                        .Attributes.Add("nowrap", "nowrap")
                    End With
                Next
            End If

        Else    '当前节点不是标题
            ' 设置菜单的样式
            With CType(sender, DataGrid)
                If .ID.ToLower = "dbgrid1" _
                    And (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then
                    ' 为删除按钮增加确认提示
                    ' 为撤回按钮增加确认提示
                    ' 为恢复按钮增加确认提示
                    If e.Item.Cells(8).Controls.Count > 0 AndAlso e.Item.Cells(8).Controls(0).GetType.Name.ToLower() = "DataGridLinkButton".ToLower Then
                        CType(e.Item.Cells(8).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & _
                        mRm.GetString("S00213") & """)")
                    End If
                    If e.Item.Cells(5).Controls.Count > 0 AndAlso e.Item.Cells(5).Controls(0).GetType.Name.ToLower() = "DataGridLinkButton".ToLower Then
                        CType(e.Item.Cells(5).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & _
                        mRm.GetString("S00304") & """)")
                    End If
                    If e.Item.Cells(6).Controls.Count > 0 AndAlso e.Item.Cells(6).Controls(0).GetType.Name.ToLower() = "DataGridLinkButton".ToLower Then
                        CType(e.Item.Cells(6).Controls(0), LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & _
                        mRm.GetString("S00305") & """)")
                    End If

                    ' 点击新标签打开，开启一个新窗口打开工作项目，不需要传参数
                    Dim linkStr As String = "main.aspx?repref=" & Session("repref") & _
                        "&rcId=" & e.Item.Cells(thisColIndex.rcId + miFixCol).Text & "&flag=" & Session("flag") & _
                        "&aepUrl=rcFrame.aspx&isReadOnly=1" & _
                        "&openWiId=" & e.Item.Cells(thisColIndex.wiId + miFixCol).Text

                    '复制工作项目地址
                    If miNoCopy = 1 Then
                        ' With noCopy = 1, the open link's href is "#" and the read-only page
                        ' opens via window.open, so the target address is not in the link itself.
                        ' Otherwise the address goes straight into href with target _blank.
                        With CType(e.Item.Cells(4).Controls(0), LinkButton).Attributes
                            .Remove("href")
                            .Add("href", "#")
                            .Remove("target")
                            .Add("target", "_self")
                            .Remove("onclick")
                            .Add("onclick", "javascript:window.open('" & linkStr & "', 'answer', " & _
                                            "'scrollbars=1,directories=no,location=no,menubar=no,resizable=1,status=no,toolbar=no');")
                        End With
                    Else
                        With CType(e.Item.Cells(4).Controls(0), LinkButton).Attributes
                            .Remove("href")
                            .Add("href", linkStr)
                            .Remove("target")
                            .Add("target", "_blank")
                        End With
                    End If


                    '恢复加链接
                    If e.Item.Cells(7).Controls.Count > 0 AndAlso e.Item.Cells(7).Controls(0).GetType.Name.ToLower() = "DataGridLinkButton".ToLower Then
                        ' The update link (cell 7) opens the same main page with isReadOnly=0, in
                        ' a new window.
                        linkStr = "main.aspx?repref=" & Session("repref") & _
                         "&rcId=" & e.Item.Cells(thisColIndex.rcId + miFixCol).Text & "&flag=" & Session("flag") & _
                         "&aepUrl=rcFrame.aspx&isReadOnly=0"
                        With CType(e.Item.Cells(7).Controls(0), LinkButton).Attributes
                            .Remove("href")
                            .Add("href", linkStr)
                            .Remove("target")
                            .Add("target", "_blank")
                        End With
                    End If
                End If
            End With
            ' With alternating colours on, rows keep their colours and no hover script is added.
            If turnflag = "1" Then ' 连续行时，不改变颜色

            ElseIf e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
                ' When the selection colour differs from the hover colour, rowHoverScript builds
                ' both handlers. Otherwise a plain hover is used, and onmouseout restores the item
                ' colour on every row except the selected one, so the selection highlight is not
                ' wiped.
                If selbgcolor.Trim.ToLower <> thisstyle.thoverColor.Trim.ToLower Then
                    e.Item.Attributes.Add("onmouseover", publicCls.rowHoverScript(selbgcolor.Trim.ToLower, thisstyle.thoverColor))
                    e.Item.Attributes.Add("onmouseout", publicCls.rowHoverScript(selbgcolor.Trim.ToLower, thisstyle.thoutColor))
                Else
                    e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & thisstyle.thoverColor & "'")
                    Dim selectedIndex As Integer = dbGrid1.SelectedIndex
                    If selectedIndex < 0 Then selectedIndex = 0
                    If selectedIndex <> e.Item.ItemIndex Then
                        e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & thisstyle.HbgColor & "'")
                    End If
                End If
            End If

            Dim tmpStr As String

            iCnt3 = e.Item.Cells.Count
            Dim iLenLong As Integer = 0
            ' Main-grid data cells start after the button columns, and detail grids have no
            ' offset. Cell i maps to DataItem(i - iFix): with miFixCol 9, cell 12 reads field 3.
            ' The first data cell and the rcId cell are skipped.
            Dim iFix As Integer = If(CType(sender, DataGrid).ID.ToLower = "dbgrid1", miFixCol, 0)
            For i = iFix To iCnt3 - 1
                If e.Item.Cells(CInt(i)).Visible And i > iFix And i <> thisColIndex.rcId + iFix Then
                    tmpStr = e.Item.Cells(CInt(i)).Text.Trim
                    If tmpStr <> "" Then
                        ' 根据日期格式设置时间显示格式
                        If IsDate(tmpStr) And e.Item.DataItem(CInt(i - iFix)).GetType.ToString.ToLower = "system.datetime" Then
                            If Hour(CDate(tmpStr)) = 0 And Minute(CDate(tmpStr)) = 0 And Second(CDate(tmpStr)) = 0 Then
                                e.Item.Cells(CInt(i)).Text = CDate(tmpStr).ToShortDateString()
                            End If
                        ElseIf Len(tmpStr) > mIMaxLen And mIMaxLen > 0 Then
                            e.Item.Cells(CInt(i)).Text = Left(tmpStr, mIMaxLen) + " ..."
                        End If
                    End If
                End If
            Next

            Dim ut As System.Text.Encoding
            ' The row's width is the byte count of all its cells in Encoding.Default, stored in
            ' varrayList for the width calculation in showGrid.
            For i = 0 To iCnt3 - 1
                ut = System.Text.Encoding.Default
                iLenLong = iLenLong + ut.GetByteCount(e.Item.Cells(CInt(i)).Text)
            Next
            varrayList.Add(iLenLong.ToString)

            ' 数据单元格内容按纯文本输出
            Dim bMainGrid As Boolean = (CType(sender, DataGrid).ID.ToLower = "dbgrid1")
            For i = 0 To iCnt3 - 1
                With e.Item.Cells(CInt(i))
                    ' Encoding runs after truncation and after the byte count, so the " ..." cut
                    ' and the width measure both see the raw text. Cells holding controls,
                    ' "&nbsp;" cells and the main grid's fixed button columns are left alone.
                    If .Controls.Count = 0 AndAlso (Not bMainGrid OrElse i >= miFixCol) AndAlso .Text <> "&nbsp;" Then
                        .Text = Server.HtmlEncode(.Text)
                    End If
                End With
            Next
        End If

    End Sub

    ''' <summary>
    ''' CommandArgument is the row's rcId set in adjustMenu. The command name only selects the log
    ''' text, because both "lock" and "open" call openLock with -1. On success, the grid is rebuilt
    ''' and the action logged; on failure, the error is shown and nothing changes.
    ''' </summary>
    Private Sub lockApp(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim repRef As String = ""
        Dim opDesc As String = ""
        Dim xmlDoc As New System.Xml.XmlDocument
        repRef = e.CommandArgument
        If e.CommandName = "lock" Then
            opDesc = rmFunc(mRm.GetString("S00299"), repRef)
        ElseIf e.CommandName = "open" Then
            opDesc = rmFunc(mRm.GetString("S00300"), repRef)
        End If

        Dim thisERC As New ESRepCase
        thisERC.connect(thisConn.m_state)
        If Not thisERC.openLock(repRef, -1) Then
            errWindow.errDebug(Me, thisERC.errNumber - vbObjectError, thisERC.errDescription, True)
            Exit Sub
        Else
            setdbgrid(Session("repref"))
            AddLog(thisConn, mRm.GetString("S00290") & " - " & mRm.GetString("S00301"), opDesc)
        End If
    End Sub
    ''' <summary>
    ''' Handles the work-item commands of main-grid data rows. Rows without a work item are ignored,
    ''' and commands other than redo, undo and delProc fall through the Select. Every branch
    ''' rebuilds or redirects only after the workflow call succeeds.
    ''' </summary>
    Private Sub dbGrid1_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.ItemCommand
        ' thisColIndex is reloaded from ViewState before the wiId and rcId cells are read.
        If Not Me.ViewState("thisColIndex") Is Nothing Then Me.thisColIndex = Me.ViewState("thisColIndex")

        Dim item As DataGridItem = e.Item

        If Not (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem) Then Exit Sub

        Dim sWiId As String = e.Item.Cells(thisColIndex.wiId + miFixCol).Text
        If sWiId = "" Or sWiId = "&nbsp;" Then Exit Sub

        Dim sRcId As String = e.Item.Cells(thisColIndex.rcId + miFixCol).Text
        Dim thisEsm As New ESM
        Dim strError As String
        thisEsm.connect(thisConn.m_state, Nothing, True)
        Select Case e.CommandName
            Case "redo", "undo"
                Dim thisProcInst As ESProcInst = Nothing
                Dim thisVar As _IDBAccessor = Nothing
                Dim sErrWiMsg As String = ""
                ' Both redo and undo first call Undo on the work item. On failure the fixed
                ' message is replaced by the error description when an error number is set.
                If Not thisEsm.Undo(sWiId, thisProcInst, thisVar, True, sErrWiMsg, False) Then
                    strError = "本工作项目下一步已处理，不能撤回。"
                    If thisEsm.errNumber Then
                        strError = thisEsm.errDescription
                    End If
                    errWindow.errDebug(Me, thisEsm.errNumber - vbObjectError, strError, True)
                    Exit Sub
                End If
                If e.CommandName = "redo" Then
                    Dim bMarked As Boolean
                    Dim bOpen As Boolean
                    ' For redo, MarkOpen reports through bOpen whether the record is opened. When
                    ' it is, the work item is committed before the page is opened read-only;
                    ' otherwise Session("dowi") is set and the page opens editable.
                    If Not thisEsm.MarkOpen(sRcId, sWiId, bMarked, bOpen, True) Then
                        errWindow.errDebug(Me, thisEsm.errNumber - vbObjectError, thisEsm.errDescription, True)
                        Exit Sub
                    End If
                    If bOpen Then
                        If Not thisEsm.CommitWorkItem(Nothing, sRcId, "", "", sWiId, Nothing, False, False, "", False, Nothing, Nothing) Then
                            errWindow.errDebug(Me, thisEsm.errNumber - vbObjectError, thisEsm.errDescription, True)
                            Exit Sub
                        End If

                    End If

                    Dim sTmp As String
                    sTmp = "main.aspx?repref=" & Session("repref") & _
                        "&rcId=" & sRcId & _
                        "&wiId=" & sWiId & "&aepUrl=../Appfunc/rcFrame.aspx" & "&tid=0&flag=" & Session("flag") & _
                        "&isReadOnly=" & IIf(bOpen = True, 1, 0)

                    If bOpen = False Then
                        Session("dowi") = True
                    End If
                    ' Redirects the parent window rather than this frame, so the main page
                    ' replaces the whole frameset.
                    Dim strScript As String = "window.parent.location.href=""" & sTmp & """"
                    innerScript(Me, strScript, "JavaScript", "showMsgClientScript", False, 1)
                Else
                    setdbgrid(Session("repref"))
                    Dim strScript As String
                    ' The confirmation is shown as a VBScript MsgBox after the grid is rebuilt.
                    ' space(5) and space(15) pad the message.
                    strScript = "MsgBox space(5) & """ & mRm.GetString("S00188") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                    innerScript(Me, strScript, "vbscript", "showMsgClientScript", True, 0)
                End If
            Case "delProc"
                ' Removes the process for this work item, then rebuilds the grid and shows the
                ' resource-text confirmation in the same way as undo.
                If Not thisEsm.DeleteProc(sWiId, Nothing, Nothing) Then
                    errWindow.errDebug(Me, thisEsm.errNumber - vbObjectError, thisEsm.errDescription, True)
                    Exit Sub
                Else
                    setdbgrid(Session("repref"))
                    Dim strScript As String
                    strScript = "MsgBox space(5) & """ & mRm.GetString("S00348") & """ & space(15), vbInformation+vbOKOnly,""" & mRm.GetString("S00147") & """" & vbCr
                    innerScript(Me, strScript, "vbscript", "showMsgClientScript", True, 0)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Copies the session style onto g. Each set* flag equal to 1 turns the matching font property
    ''' on. Underline is the exception: when the header flag is not 1, the header gets the
    ''' "delUnderline" CSS class instead of Font.Underline = False. Header and item heights come
    ''' from the style strings through Unit.Parse.
    ''' </summary>
    Public Sub DataStyleSet(ByVal g As DataGrid)
        With g
            .SelectedItemStyle.BackColor = Color.FromName(selbgcolor)
            '设置表头样式
            .HeaderStyle.BackColor = Color.FromName(thisstyle.thBgColor)
            .HeaderStyle.ForeColor = Color.FromName(thisstyle.thbgFontColor)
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
                .HeaderStyle.CssClass = "delUnderline"
            End If
            If thisstyle.setStrikeout = 1 Then
                .HeaderStyle.Font.Strikeout = True
            Else
                .HeaderStyle.Font.Strikeout = False
            End If
            .HeaderStyle.Height = Unit.Parse(CStr(thisstyle.theight))
            If thisstyle.setClrj = 1 Then
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            '设置其余行的样式
            .ItemStyle.BackColor = Color.FromName(thisstyle.HbgColor)
            .ItemStyle.ForeColor = Color.FromName(thisstyle.HbgFontColor)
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
            .ItemStyle.Height = Unit.Parse(CStr(thisstyle.Htheight))
        End With
    End Sub

End Class
