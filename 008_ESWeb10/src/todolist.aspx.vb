' Lists a user's work items in a paged DataGrid and lets the user open, batch-open, revert or
' release them. When the session's tid1 is 0 it lists pending items; otherwise it lists items of
' the first table in m_oTabs, and for the selected row it adds one detail grid per further table
' into panelMain. Every rebuild goes through setDbGrid, which fetches a page and hands it to
' showGrid. showGrid binds the grid (styling each row through grid_itemDataBound), sets the paging
' state, then calls ShowButton, maskWi_wait and the hidden-column setup. Paging, sort strings and
' column ordinals live in ViewState so each postback rebuilds the same view, while tid1, repref,
' DataCond and grpFilter are kept in Session.
Imports System.Xml
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports ESWeb10.inc
Imports Resources.res

Public Class Main_todolist
    Inherits ESBasePage

    ''' <summary>
    ''' Shown only when the session's repref is non-empty; clicking it goes to the condition page
    ''' and passes aepUrl so that page can send the user back.
    ''' </summary>
    Protected WithEvents btnGotoCond As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnBatchDowi As System.Web.UI.WebControls.LinkButton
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
    ''' <summary>
    ''' Holds the one-based current page. PageChange does its arithmetic on this text, so it must
    ''' still hold the number that ShowButton last wrote.
    ''' </summary>
    Protected WithEvents lblCurPage As System.Web.UI.WebControls.Label
    Protected WithEvents lblPageNum As System.Web.UI.WebControls.Label
    Protected WithEvents txtCurPage As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnGo As System.Web.UI.WebControls.Button
    Protected WithEvents panelMain As System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Return address sent to the pages this one opens. It is set on every load, before any
    ''' postback event handler reads it.
    ''' </summary>
    Private aepUrl As String


    ''' <summary>
    ''' Switches each end-of-range navigation control between a live link and a plain label.
    ''' Example: CurrentPageIndex 2 and PageCount 3 give page "3" of "3", so First/Pre are links and
    ''' Next/Last are labels. With one page, all four are labels.
    ''' </summary>
    Private Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = Me.ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = Me.ViewState("PageCount")
        ' The label text is compared as a number through late-bound conversion, so a non-numeric
        ' label would throw here.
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
        ' The two texts are compared as strings, so both must be written in the same number
        ' format.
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
    ''' Toggles the sort of the grid that raised the event. The ViewState key is "sort" plus the
    ''' grid ID, so a detail grid with ID "dbGrid7" uses "sortdbGrid7", which newDetailTable reads
    ''' back. Example: stored "name asc" and a click on name gives "name desc"; another click gives
    ''' "name asc"; a click on date gives "date asc".
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim curSort As String = Me.ViewState.Item("sort" & sender.id)
        Dim curField As String, ascDesc As String
        ' A stored string with no direction suffix, such as the empty string set on first load,
        ' always starts the new sort ascending.
        If curSort.ToLower.IndexOf(" desc") = -1 And curSort.ToLower.IndexOf(" asc") = -1 Then
            ascDesc = " asc"
        Else
            ' Takes the field name as the text before the first space, so a sort expression must
            ' not contain spaces itself.
            curField = curSort.Substring(0, curSort.IndexOf(" "))
            If curField = e.SortExpression Then
                If curSort.ToLower.IndexOf(" asc") = -1 Then
                    ascDesc = " asc"
                Else
                    ascDesc = " desc"
                End If
            Else
                ascDesc = " asc"
            End If
        End If
        ' Only the string is stored here. setDbGrid and newDetailTable turn it into the order
        ' field and direction on the rebuild.
        Me.ViewState.Item("sort" & sender.id) = e.SortExpression + ascDesc
        setDbGrid()
    End Sub
    ''' <summary>
    ''' Jumps to the typed page number. Non-numeric input becomes 1, then the value is clamped to
    ''' 1..PageCount. Example: PageCount 4 and input "9" give page 4, so CurrentPageIndex is 3.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If Not IsNumeric(txtCurPage.Text) Then txtCurPage.Text = 1
        If txtCurPage.Text > Me.ViewState.Item("PageCount") Then
            txtCurPage.Text = Me.ViewState.Item("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If

        Me.ViewState.Item("CurrentPageIndex") = txtCurPage.Text - 1
        setDbGrid()
    End Sub
    ''' <summary>
    ''' Moves relative to the page shown in lblCurPage. No bounds are checked here, because
    ''' ShowButton hides First/Pre on page 1 and Next/Last on the last page, and showGrid lowers an
    ''' index past the last page.
    ''' </summary>
    Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Select Case e.CommandArgument.ToString.ToLower
            Case "first"
                lblCurPage.Text = 1
            Case "pre"
                lblCurPage.Text = lblCurPage.Text - 1
            Case "next"
                lblCurPage.Text = lblCurPage.Text + 1
            Case "last"
                lblCurPage.Text = Me.ViewState.Item("PageCount")
        End Select
        ' CurrentPageIndex is zero-based while the label is one-based, hence the minus one.
        Me.ViewState.Item("CurrentPageIndex") = lblCurPage.Text - 1
        setDbGrid()
    End Sub

    ''' <summary>
    ''' Order field and order type that getOrderInfo fills from a sort string. setDbGrid and
    ''' newDetailTable both overwrite them, so each must call getOrderInfo just before its own
    ''' fetch.
    ''' </summary>
    Dim msOrdByFld As String = ""
    Dim miOrdBy As Long = 0
    ''' <summary>
    ''' Number of declared columns in front of the data columns. showGrid resets it to dbGrid1's
    ''' column count after binding. Every cell lookup adds it to an ordinal from thisColIndex.
    ''' Example: ordinal 2 with 5 fixed columns is cell 7.
    ''' </summary>
    Dim miFixCol As Integer = 5
    ''' <summary>
    ''' Copied from Session "tid1". 0 selects the pending-items list; any other value selects the
    ''' table-based list with checkboxes and batch processing.
    ''' </summary>
    Dim miTid As Integer = 0
    ''' <summary>
    ''' True when the HeaderStyleWrap setting is 0. Only when it is False does grid_itemDataBound
    ''' add nowrap to header cells.
    ''' </summary>
    Dim mbStyleWrap As Boolean = False
    ''' <summary>
    ''' Longest text shown in a data cell before it is cut and given " ...". A value of 0 or less
    ''' turns the cut off.
    ''' </summary>
    Dim mIMaxLen As Integer = 50
    ''' <summary>
    ''' Collects one byte count per bound row. showGrid uses the largest to size the grid when a
    ''' fixed 96% width is not configured.
    ''' </summary>
    Dim varrayList As New ArrayList

    ''' <summary>
    ''' Grid style settings read from Session "GridStyleStructure" on each load. Every styling
    ''' method reads from it.
    ''' </summary>
    Dim thisstyle As styleInfo
    ''' <summary>
    ''' Tables that getTabs_ fills for the current repref and tid. Item 1 feeds the main grid; items
    ''' 2 and up feed the detail grids.
    ''' </summary>
    Dim m_oTabs As New ESCore.ESxlTables

    Protected WithEvents fresh As HtmlControls.HtmlInputHidden

    ''' <summary>
    ''' Counts from the last batch run: checked rows, rows MarkOpen refused, and rows it accepted.
    ''' </summary>
    Public lNum As Long
    Public lNoNum As Long
    Public lDealNum As Long

    ''' <summary>
    ''' Restores the column ordinals from ViewState at Init, so they are available before Load and
    ''' before any postback event reads cells by ordinal.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init

        If (Me.ViewState("thisColIndex") IsNot Nothing) Then thisColIndex = Me.ViewState("thisColIndex")

    End Sub

    ''' <summary>
    ''' On first load, copies query-string options into ViewState and Session, builds the first page
    ''' and warns about pending items. On postback it rebuilds the grid and restores the checkboxes.
    ''' The rebuild also recreates the dynamic detail grids with the same IDs before postback events
    ''' such as their sorts are raised.
    ''' </summary>
    Protected Sub Page_Load1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lRecCount As Long
        Dim rs As ESCommon.IRecordset
        Dim theWorkItems As ESCore.ESWorkItems

        ' Without a session connection nothing can be queried, so the error is reported and the
        ' page stops here.
        If Session.Item("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, S00272, True)
            If mRm IsNot Nothing Then DataBind()
            Exit Sub

        End If
        If (Me.ViewState("thisColIndex") IsNot Nothing) Then thisColIndex = Me.ViewState("thisColIndex")

        aepUrl = "../Main/todolist.aspx"
        mIMaxLen = GetSettings("dataMaxLen", 50)
        ' Compares the setting with 0, so a missing setting (default 0) leaves header wrapping on.
        mbStyleWrap = (GetSettings("HeaderStyleWrap", 0) = 0)
        thisstyle = Session("GridStyleStructure")
        Session("lastTime") = Now
        If Not (Page.IsPostBack) Then
            If mRm IsNot Nothing Then DataBind()
            ' When ifHasCond is present, tid1 and repref are not read from the query string; the
            ' values already in Session are kept, along with DataCond further down.
            If (Request.QueryString.Item("ifHasCond") IsNot Nothing) Then
                Me.ViewState("ifHasCond") = Request.QueryString.Item("ifHasCond")
            Else
                Me.ViewState("ifHasCond") = ""
            End If
            If Me.ViewState("ifHasCond") = "" Then
                If (Request.QueryString.Item("tid1") IsNot Nothing) Then
                    Session("tid1") = Request.QueryString.Item("tid1")
                Else
                    Session("tid1") = "0"
                End If

                If (Request.QueryString.Item("repref") IsNot Nothing) Then
                    Session("repref") = Request.QueryString.Item("repref")
                Else
                    Session("repref") = ""
                End If
            End If
            ' The condition page can only be used when there is a repref.
            If Session("repref") = "" Then
                btnGotoCond.Visible = False
            Else
                btnGotoCond.Visible = True
            End If

            Dim strGrpId As String
            Dim strGrpV As String

            ' Coming from left_begin.aspx clears any saved group filter. A new fldId/fldV pair
            ' below can then set a new one.
            If Not (Page.Request.UrlReferrer Is Nothing) Then
                If Page.Request.UrlReferrer.LocalPath IsNot Nothing Then
                    If Page.Request.UrlReferrer.LocalPath.IndexOf("left_begin.aspx") > 0 Then
                        Session.Item("grpFilter") = ""
                    End If
                End If
            End If

            If Not (Page.Request.QueryString.Item("fldId") Is Nothing) Then
                strGrpId = Page.Request.QueryString.Item("fldId")
                If (strGrpId IsNot Nothing AndAlso strGrpId.Length > 0) Then
                    strGrpV = Page.Request.QueryString.Item("fldV")
                    If (strGrpV IsNot Nothing AndAlso strGrpV.Length > 0) Then
                        Session.Item("grpFilter") = makeGrpFilter(strGrpId, strGrpV, False)
                    End If
                End If
            End If
            ' DataCond is cleared unless ifHasCond is "1", so a saved condition applies only when
            ' the page is opened with ifHasCond=1.
            If Me.ViewState("ifHasCond") <> "1" Then
                Session.Item("DataCond") = ""
            End If

            ' A fresh page starts unsorted on page 1. The sort string is empty, so dataGridSort's
            ' first click gives ascending.
            Me.ViewState("sortdbGrid1") = ""
            Me.ViewState("CurrentPageIndex") = 0

            setDbGrid()   ' dbGrid1

            '检查有没有需要处理的事项。
            theWorkItems = New ESCore.ESWorkItems
            ' A second GetList with mode 1 is used only to count items that still need handling. A
            ' non-zero count shows an alert and points the parent frameset at Doing.aspx.
            theWorkItems.Connect(thisConn.m_state)
            rs = theWorkItems.GetList(thisConn.m_state.userId, 1)
            If theWorkItems.errNumber <> 0 Then
                errWindow.errDebug(Me, theWorkItems.errNumber - vbObjectError, theWorkItems.errDescription, True)
                Exit Sub
            End If
            lRecCount = rs.RowCount
            If lRecCount > 0 Then
                Dim js1 As String
                ' The count fills the resource message S00308. The script then reloads the main
                ' frame and resizes and selects a node in the left frame's tree.
                js1 = "alert('" & rmFunc(S00308, CStr(lRecCount)) & "');"
                js1 = js1 & "window.parent.main.location.href='../Appfunc/Doing.aspx';" & _
                        "var tree=window.parent.leftFrame.document.getElementById(""tvTreeView"");tree.style.height=document.body.clientHeight;tree.selectedNodeIndex=""2"";"
                errWindow.innerScript(Me, js1, "JavaScript", "gotoDoing", False, 1)
            End If
            theWorkItems = Nothing
            ' Ends the first-load path so the checkbox restore below runs only on postbacks.
            Exit Sub
        End If
        ' Records which rows are checked before setDbGrid rebinds and recreates the checkbox
        ' controls. The indexes go into a string such as ",0,3".
        Dim ifHide As String = ""
        Dim ifChecks(-1) As String

        If dbGrid1.Items.Count > 0 Then
            For i As Integer = 0 To dbGrid1.Items.Count - 1
                If CType(dbGrid1.Items(i).Cells(0).Controls(0), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked Then
                    ifHide = ifHide & "," & i.ToString
                End If
            Next
        End If


        setDbGrid()
        ' Splitting ",0,3" gives "", "0", "3", so the loop starts at index 1 to skip the empty
        ' first element.
        If ifHide.Length > 0 Then ifChecks = ifHide.Split(",")
        If ifChecks.Length > 1 Then
            For i As Integer = 1 To ifChecks.Length - 1
                Dim th1 As Integer = CType(ifChecks(i), Integer)
                ' The new data may have fewer rows than before, so indexes beyond the rebuilt grid
                ' are skipped.
                If th1 < dbGrid1.Items.Count Then CType(dbGrid1.Items(th1).Cells(0).Controls(0), System.Web.UI.HtmlControls.HtmlInputCheckBox).Checked = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Positions of dbGrid1's declared columns. They match the literal indexes used elsewhere: 0
    ''' checkbox, 1 detail, 2 open, 3 process link, 4 revert/release.
    ''' </summary>
    Private Enum colHeader As Integer
        chkbox = 0
        undo = 4
        detail = 1
        proc = 3
        dowi = 2
    End Enum

    ''' <summary>
    ''' Ordinals of key data fields (wiId, rcId, state1, isFirst, dlDate) in the recordset.
    ''' GetHiddenCols fills it and showGrid keeps it in ViewState so postbacks can find those cells.
    ''' </summary>
    Dim thisColIndex As colIndex
    ''' <summary>
    ''' Rebuilds dbGrid1 and the detail panel from the current sort, page, tid and filters. Each
    ''' paging, sorting, selection and command handler calls it. Any failure or empty result goes to
    ''' PerfExit, which hides the grid and resets paging to page 1 of 1.
    ''' </summary>
    Public Sub setDbGrid()
        Dim ifHide As String = ""

        Dim lTotalNum As Long = -1
        Dim i As Integer, j As Integer, k As Integer
        Dim orderStr As String
        orderStr = Me.ViewState("sortdbGrid1")
        ' Turns the stored sort string into msOrdByFld and miOrdBy for the fetch below.
        getOrderInfo(orderStr, msOrdByFld, miOrdBy)


        If (Session.Item("tid1") IsNot Nothing) Then
            miTid = Session.Item("tid1")
        End If
        Dim repref As String = ""

        repref = Session.Item("repref")

        ' The table set must load even for the pending list, because the detail loop later in this
        ' method depends on its Count.
        If Not (getTabs_(Me, m_oTabs, thisConn, repref, miTid)) Then GoTo PerfExit

        ' The checkbox and detail columns start hidden. Only the table-based branch turns them
        ' back on.
        dbGrid1.Columns(0).Visible = False
        dbGrid1.Columns(1).Visible = False
        Dim rowCount As Integer
        Dim rs As ESCommon.IRecordset
        Dim strShowFields As String
        Dim theWorkItems As ESCore.ESWorkItems
        Dim tab1 As ESCore.ESxlTable
        Dim pageSize As Integer
        Dim strDataCond1 As String
        Dim grpFilter1 As String

        pageSize = thisstyle.pageSize
        lTotalNum = 0

        If miTid = 0 Then
            '待处理事件
            strShowFields = ESVbPub.GetShowField(Me, thisConn, "workings")
            theWorkItems = New ESCore.ESWorkItems
            theWorkItems.Connect(thisConn.m_state)
            ' The page number passed is one-based. lTotalNum receives the total row count used for
            ' paging.
            rs = theWorkItems.GetList(thisConn.m_state.userId, 0, Nothing, pageSize, Me.ViewState("CurrentPageIndex") + 1, strShowFields, msOrdByFld, CType(miOrdBy, ESCore.CESEnum_OrdType), thisConn.replacerId, lTotalNum)
            If theWorkItems.errNumber <> 0 Then
                errWindow.errDebug(Me, theWorkItems.errNumber - vbObjectError, theWorkItems.errDescription, True)
                GoTo PerfExit
            End If
            dbGrid1.Columns(0).Visible = False
            btnBatchDowi.Visible = False
        Else
            '已发表的工件
            strDataCond1 = ""
            ' A saved condition is rewritten through the table set's field mapping before it is
            ' used as a data filter.
            If Me.ViewState("ifHasCond") = "1" Then
                strDataCond1 = m_oTabs.ReplaceFilterFlds(Session.Item("DataCond"), False)
                If m_oTabs.errNumber Then
                    errWindow.errDebug(Me, m_oTabs.errNumber - vbObjectError, m_oTabs.errDescription, True)
                    GoTo PerfExit
                End If
            End If
            strShowFields = ESVbPub.GetShowField(Me, thisConn, "working")
            grpFilter1 = Session.Item("grpFilter")
            If grpFilter1 Is Nothing Then grpFilter1 = ""

            tab1 = m_oTabs.item(1)
            ' Fetches one page of the first table, filtered by group filter, condition and the two
            ' work-item state values. ifHide is then handed to showGrid as the hidden-column list.
            rs = tab1.GetData(thisConn.m_state.userId, grpFilter1, "", miTid, pageSize, Me.ViewState("CurrentPageIndex") + 1, strDataCond1, strShowFields, ESCore.CESEnum_wiState.estate_Init, ESCore.CESEnum_wiState1.estate_Free, "", ifHide, msOrdByFld, miOrdBy, lTotalNum)
            If tab1.errNumber <> 0 Then
                errWindow.errDebug(Me, tab1.errNumber - vbObjectError, tab1.errDescription, True)
                GoTo PerfExit
            End If
            ' An empty table-based result leaves through PerfExit, so the checkbox column and
            ' batch button stay hidden.
            If rs.EOF OrElse rs.BOF Then
                rs = Nothing
                GoTo PerfExit
            End If

            ' The detail column is useful only when there are further tables to show for a row.
            dbGrid1.Columns(0).Visible = True
            btnBatchDowi.Visible = True
            If m_oTabs.Count > 1 Then dbGrid1.Columns(1).Visible = True
        End If

        If rs.EOF Then
            GoTo PerfExit
        End If

        ' Falls back to the recordset's own total when the fetch left the count at 0.
        If lTotalNum = 0 Then lTotalNum = rs.TotalCount
        showGrid(dbGrid1, rs, ifHide, lTotalNum)

        adjustMenu()

        ' Detail grids are always rebuilt from scratch, so stale ones from an earlier selection
        ' are removed first.
        If panelMain.Controls.Count > 0 Then panelMain.Controls.Clear()
        If m_oTabs.Count <= 1 Then
            Exit Sub
        End If
        If miTid <> 0 And m_oTabs.Count > 1 Then
            For i = 2 To m_oTabs.Count()
                tab1 = m_oTabs.item(i)
                ' Each further table is queried for the selected row's rcId, wiId and state1, read
                ' from the data cells offset by miFixCol. showGrid sets SelectedIndex before this
                ' runs, so SelectedItem exists.
                newDetailTable(tab1, dbGrid1.SelectedItem.Cells(thisColIndex.rcId + miFixCol).Text, dbGrid1.SelectedItem.Cells(thisColIndex.wiId + miFixCol).Text, 0, CType(dbGrid1.SelectedItem.Cells(thisColIndex.state1 + miFixCol).Text, ESCore.CESEnum_wiState1))
            Next
        End If
        Exit Sub

' Shared failure and empty path: no grid, a record count of 0, and navigation set for a single
' page.
PerfExit:
        dbGrid1.Visible = False
        lblRecordNum.Text = 0
        Me.ViewState("PageCount") = 1
        Me.ViewState("CurrentPageIndex") = 0
        ShowButton()
        If panelMain.Controls.Count > 0 Then panelMain.Controls.Clear()

    End Sub


    ''' <summary>
    ''' Copies the recordset into a DataTable, works out paging, binds and styles the grid, then
    ''' marks rows and hides columns. rowCount is the total number of matching records, not the rows
    ''' on this page.
    ''' </summary>
    Private Sub showGrid(ByVal g As System.Web.UI.WebControls.DataGrid, _
            ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String, ByVal rowCount As Integer)
        If rs.EOF() Then Exit Sub

        Dim iFld As Integer
        Dim fldName As String
        Dim dt1 As System.Data.DataTable
        Dim dv1 As System.Data.DataView
        Dim i As Integer
        Dim pageSize As Integer

        Try
            Dim dr As DataRow
            Dim obj As Object
            Dim m_iRecorder As Integer, m_iRecorder2 As Integer, iMan As Integer
            ' Also fills thisColIndex from the recordset. It is saved at once so postbacks can
            ' read cells by ordinal.
            hiddenCols = GetHiddenCols(rs, thisColIndex, hiddenCols, True, rowCount)
            Me.ViewState("thisColIndex") = thisColIndex

            dt1 = New System.Data.DataTable

            For iFld = 0 To rs.FieldCount - 1
                fldName = rs.get_FieldName(CShort(iFld))
                dt1.Columns.Add(fldName)
                dt1.Columns(dt1.Columns.Count - 1).AllowDBNull = True
                ' Field type 4 gets a DateTime column. grid_itemDataBound relies on this to detect
                ' dates.
                If rs.get_FieldType(iFld) = 4 Then
                    dt1.Columns(dt1.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next

            ' When a wiId field exists, the process link column takes its URL from the "_wiId"
            ' field.
            If thisColIndex.wiId > 0 Then CType(g.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).DataNavigateUrlField = "_wiId"
            pageSize = thisstyle.pageSize


            lblRecordNum.Text = rowCount
            ' Example: 45 records with a page size of 20 gives Ceiling(2.25) = 3 pages. 0 records
            ' still gives 1 page.
            Me.ViewState("PageCount") = Math.Max(1, Math.Ceiling(lblRecordNum.Text / pageSize))
            ' Only lowers an index that has run past the last page. Example: index 5 with 3 pages
            ' becomes index 2.
            If Me.ViewState("CurrentPageIndex") + 1 > Me.ViewState("PageCount") Then
                Me.ViewState("CurrentPageIndex") = Me.ViewState("PageCount") - 1
            End If

            i = 0
            While Not (rs.EOF Or rs.BOF)
                dr = dt1.NewRow()

                For m_iRecorder = 0 To rs.FieldCount - 1
                    obj = rs.Fields(m_iRecorder)
                    dr.Item(m_iRecorder) = obj
                Next

                dt1.Rows.Add(dr)
                rs.moveNext()
                i = i + 1
            End While
            dv1 = New System.Data.DataView(dt1)
            With g
                ' Header texts of the declared button and link columns come from resource strings.
                CType(.Columns(1), System.Web.UI.WebControls.ButtonColumn).Text = S00086
                CType(.Columns(2), System.Web.UI.WebControls.ButtonColumn).Text = S00046
                CType(.Columns(3), System.Web.UI.WebControls.HyperLinkColumn).Text = S00274
                CType(.Columns(4), System.Web.UI.WebControls.ButtonColumn).Text = S00090
                DataStyleSet(g)
                .DataSource = dv1
                .PageSize = pageSize
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()

                ' Example of the computed width: the longest row is 120 bytes, header font size
                ' "12" gives 120*11 = 1320 and item font size "10" gives 1080, so the width is
                ' 1320. Val reads only the leading number of each size.
                If thisstyle.setHWeight = "1" Then
                    .Width = Unit.Parse("96%")
                Else
                    m_iRecorder = 0
                    For iMan = 0 To varrayList.Count - 1
                        If (Val(varrayList.Item(iMan)) > m_iRecorder) Then
                            m_iRecorder = Val(varrayList.Item(iMan))
                        End If
                    Next
                    m_iRecorder2 = m_iRecorder * (Val(thisstyle.thbgFontSize) - 1)
                    m_iRecorder = m_iRecorder * (Val(thisstyle.HbgFontSize) - 1)
                    If (m_iRecorder2 > m_iRecorder) Then
                        .Width = Unit.Parse(m_iRecorder2.ToString)
                    Else
                        .Width = Unit.Parse(m_iRecorder.ToString)
                    End If
                End If

                ' Marks the sorted column in the headers using the stored sort string.
                If .AllowSorting Then
                    setGridHeaderText(g, Me.ViewState("sortdbGrid1"))
                End If

                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid")

            End With

        Catch ex As System.Xml.XmlException
            ' An XML error reports its line number as the error code and resets paging. Here the
            ' navigation is also redrawn.
            errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)
            lblRecordNum.Text = 0
            Me.ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub

        Catch ex As Exception
            ' Any other error is reported with a fixed code and resets paging, without redrawing
            ' the navigation.
            errWindow.errDebug(Me, -491, ex.Message, True)
            lblRecordNum.Text = 0
            Me.ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            Exit Sub
        End Try

        ' When alternating colours are on, rows get the two configured colours by even or odd
        ' index. grid_itemDataBound then adds no hover scripts.
        If thisstyle.turnflag = "1" Then

            For i = 0 To g.Items.Count - 1
                If (i Mod 2 = 0) Then
                    g.Items.Item(i).BackColor = Drawing.Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items.Item(i).BackColor = Drawing.Color.FromName(thisstyle.turnColor2)
                End If

            Next
        End If

        ShowButton()
        ' Ensures a selected row whenever there are rows, because setDbGrid reads SelectedItem for
        ' the detail tables.
        If g.SelectedIndex = -1 And g.Items.Count > 0 Then g.SelectedIndex = 0
        If g.SelectedIndex > g.Items.Count - 1 Then g.SelectedIndex = 0
        ' After binding, Columns holds only the declared columns, so this count is the offset to
        ' the first data cell.
        miFixCol = g.Columns.Count()

        ' Both steps need miFixCol to be set first: the icons and the hidden columns are located
        ' by data ordinals.
        maskWi_wait()

        Call setGridHiddenCols(g, hiddenCols, 0)
    End Sub

    ''' <summary>
    ''' Decides per row whether the revert/release button appears and what it says.
    ''' dbGrid_ItemCommand picks the action by comparing the button text with the same resource
    ''' strings. Column 4 shows only when at least one row gets a button.
    ''' </summary>
    Public Sub adjustMenu()
        Dim B_Opertorflag As Boolean
        Dim b_DelFlag As Boolean
        Dim str_del As String
        Dim m_oTR As System.Web.UI.WebControls.TableRow
        If dbGrid1.Items.Count() = 0 Then Exit Sub

        str_del = ""
        b_DelFlag = False
        ' Walks the rows of the grid's inner table. Header and footer rows are skipped by the
        ' item-type test below.
        For Each m_oTR In dbGrid1.Controls(0).Controls
            If CType(m_oTR, System.Web.UI.WebControls.DataGridItem).ItemType = System.Web.UI.WebControls.ListItemType.Item Or _
            CType(m_oTR, System.Web.UI.WebControls.DataGridItem).ItemType = System.Web.UI.WebControls.ListItemType.AlternatingItem Or _
            CType(m_oTR, System.Web.UI.WebControls.DataGridItem).ItemType = System.Web.UI.WebControls.ListItemType.SelectedItem Then

                B_Opertorflag = False
                ' CDbl needs the state1 cell to hold a number. A row qualifies when state1 is 1 or
                ' isFirst is "2".
                If CDbl(m_oTR.Cells(thisColIndex.state1 + miFixCol).Text) = 1 Or _
                    m_oTR.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                    B_Opertorflag = True

                End If

                If Not B_Opertorflag Then
                    ' Rows that qualify for neither action lose the button entirely.
                    m_oTR.Cells(4).Controls.Clear()
                Else
                    ' isFirst "2" takes priority: a row that has both gets the S00087 text and
                    ' confirm message.
                    If m_oTR.Cells(thisColIndex.isFirst + miFixCol).Text = "2" Then
                        str_del = S00087
                        CType(m_oTR.Cells(4).Controls(0), System.Web.UI.WebControls.LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & S01039 & """)")
                    ElseIf CDbl(m_oTR.Cells(thisColIndex.state1 + miFixCol).Text) = 1 Then
                        str_del = S01038
                        CType(m_oTR.Cells(4).Controls(0), System.Web.UI.WebControls.LinkButton).Attributes.Add("onclick", "javascript:return confirm(""" & S01040 & """)")
                    End If
                    CType(m_oTR.Cells(4).Controls(0), System.Web.UI.WebControls.LinkButton).Text = str_del
                    b_DelFlag = True

                End If
            End If
        Next
        dbGrid1.Columns(4).Visible = b_DelFlag

    End Sub

    ''' <summary>
    ''' Adds a marker to cell 2 of each data row. A rework marker is used when state1 is "2";
    ''' otherwise an overdue marker is used when the deadline is a valid date earlier than now.
    ''' </summary>
    Private Sub maskWi_wait()
        Dim dg As System.Web.UI.WebControls.DataGridItem
        Dim wiId As String
        Dim img As System.Web.UI.HtmlControls.HtmlImage = Nothing
        Dim label1 As System.Web.UI.WebControls.Label = Nothing
        Dim img1 As System.Web.UI.HtmlControls.HtmlImage = Nothing
        Dim label2 As System.Web.UI.WebControls.Label = Nothing

        For Each dg In dbGrid1.Items
            If dg.ItemType = System.Web.UI.WebControls.ListItemType.Item Or _
             dg.ItemType = System.Web.UI.WebControls.ListItemType.AlternatingItem Or _
             dg.ItemType = System.Web.UI.WebControls.ListItemType.SelectedItem Then

                ' Cell 2's current text is copied into a label, so the text stays visible next to
                ' the added image.
                wiId = dg.Cells(2).Text
                '返工
                If dg.Cells(thisColIndex.state1 + miFixCol).Text = "2" Then
                    label1 = New System.Web.UI.WebControls.Label
                    With label1
                        .Text = wiId
                    End With
                    dg.Cells(2).Controls.Add(CType(label1, System.Web.UI.Control))
                    img = New System.Web.UI.HtmlControls.HtmlImage
                    With img
                        .Height = 16
                        .Width = 16
                        .Src = "../images/redo_red.bmp"
                    End With
                    dg.Cells(2).Controls.Add(CType(img, System.Web.UI.Control))
                    '退回的就不再显示逾期警告的标识了

                ElseIf IsDate(dg.Cells(thisColIndex.dlDate + miFixCol).Text) AndAlso CDate(dg.Cells(thisColIndex.dlDate + miFixCol).Text) < Now Then
                    ' A deadline whose OLE date is 0 or less counts as unset and gets no overdue
                    ' marker.
                    If CDate(dg.Cells(thisColIndex.dlDate + miFixCol).Text).ToOADate > 0 Then
                        label2 = New System.Web.UI.WebControls.Label
                        With label2
                            .Text = wiId
                        End With
                        dg.Cells(2).Controls.Add(CType(label2, System.Web.UI.Control))
                        img1 = New System.Web.UI.HtmlControls.HtmlImage
                        With img1
                            .Height = 16
                            .Width = 16
                            .Src = "../images/DELAY.bmp"
                        End With
                        dg.Cells(2).Controls.Add(CType(img1, System.Web.UI.Control))
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds a caption and a sortable, auto-column grid for one further table's rows that belong to
    ''' the given record and work item. The grid ID "dbGrid" plus the table ID matches the ViewState
    ''' sort key that dataGridSort updates. A table with no rows leaves no caption behind.
    ''' </summary>
    Public Sub newDetailTable(ByVal Tab As ESCore.ESxlTable, ByVal rcId As String, ByVal wiId As String, ByVal state As ESCore.CESEnum_wiState, ByVal state1 As ESCore.CESEnum_wiState1)
        Dim lblTable As New System.Web.UI.WebControls.Label
        With lblTable
            .ID = "lbl" & Tab.Id
            .Text = "[ " & IIf(Tab.Alias <> "", Tab.Alias, Tab.Name) & " ]"
            .Font.Bold = True
            .Attributes.Add("align", "left")
            .ForeColor = Drawing.Color.FromName("#FF9900")
            .Style.Add("margin-left", "40px")
        End With
        panelMain.Controls.Add(lblTable)


        Dim grid As New System.Web.UI.WebControls.DataGrid
        ' Each detail grid keeps its own sort string, starting empty.
        If Me.ViewState("sortdbGrid" & Tab.Id) Is Nothing Then
            Me.ViewState("sortdbGrid" & Tab.Id) = ""
        End If
        ' Overwrites the shared order fields for this table's fetch.
        getOrderInfo(Me.ViewState("sortdbGrid" & Tab.Id), msOrdByFld, miOrdBy)

        Dim ds3 As System.Data.DataTable
        Dim dv3 As System.Data.DataView
        Dim rowC As DataRow
        Dim rs As ESCommon.IRecordset
        Dim hideCols As String = ""


        ' Optional arguments are left empty; the query is narrowed by rcId, wiId, the tid and the
        ' two states.
        rs = Tab.GetData(thisConn.m_state.userId, , rcId, miTid, , , , , state, state1, wiId, hideCols, msOrdByFld, miOrdBy)

        If Tab.errNumber <> 0 Then
            errWindow.errDebug(Me, Tab.errNumber - vbObjectError, Tab.errDescription, True)
            dbGrid1.Visible = False
            If panelMain.Controls.Count > 0 Then panelMain.Controls.Clear()
            Exit Sub
        End If
        ' An empty result removes the caption added above, so the table leaves no trace in the
        ' panel.
        If rs.EOF OrElse rs.BOF Then
            panelMain.Controls.Remove(lblTable)
            Exit Sub
        End If
        ds3 = New System.Data.DataTable
        For i As Integer = 0 To rs.FieldCount - 1
            ds3.Columns.Add(rs.get_FieldName(CShort(i)))
            ds3.Columns(ds3.Columns.Count - 1).AllowDBNull = True
            ' Type 4 becomes DateTime and type 3 becomes Double, so values stored as text below
            ' are converted to those types and sort correctly.
            If rs.get_FieldType(i) = 4 Then
                ds3.Columns(ds3.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
            ElseIf rs.get_FieldType(i) = 3 Then
                ds3.Columns(ds3.Columns.Count - 1).DataType = System.Type.GetType("System.Double")
            End If
        Next

        While Not (rs.EOF Or rs.BOF)
            rowC = ds3.NewRow()

            For j As Integer = 0 To rs.FieldCount - 1
                If IsDBNull(rs.Fields(j)) Then
                    rowC.Item(j) = DBNull.Value
                Else
                    ' Non-null values go in as text and the DataTable converts them to the column
                    ' type. Nulls stay DBNull.
                    rowC.Item(j) = rs.Fields(j).ToString
                End If
            Next

            ds3.Rows.Add(rowC)
            rs.moveNext()
        End While

        dv3 = New System.Data.DataView(ds3)

        ' Sorts in memory with the stored string, for example "name desc". An empty string leaves
        ' the fetched order.
        dv3.Sort = Me.ViewState("sortdbGrid" & Tab.Id)

        If dv3.Count = 0 Then
            Exit Sub
        End If

        Try
            With grid
                .ID = "dbGrid" & Tab.Id
                .AllowPaging = False
                .AllowSorting = True
                .AutoGenerateColumns = True
                .CellPadding = 3
                .CellSpacing = 0

                .BorderWidth = Unit.Pixel(1)

                DataStyleSet(grid)

                .DataSource = dv3
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()

                If .AllowSorting Then
                    setGridHeaderText(grid, Me.ViewState("sortdbGrid" & Tab.Id))
                End If
                ' The handler is attached after DataBind. It takes effect on the next postback,
                ' when setDbGrid recreates this grid with the same ID.
                AddHandler .SortCommand, AddressOf dataGridSort

                .Attributes.Add("style", "margin-top: 5px;margin-bottom: 10px;margin-left:20px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")

            End With
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        End Try

        panelMain.Controls.Add(grid)
        ' Hidden columns are computed with no row count and applied only when the list is
        ' non-empty.
        hideCols = GetHiddenCols(rs, thisColIndex, hideCols, False, 0)

        If hideCols.Length > 0 Then Call setGridHiddenCols(grid, hideCols, 0)
    End Sub


    ''' <summary>
    ''' Handles the open ("dowi") and revert/release ("undo") buttons of dbGrid1. Each reads wiId,
    ''' rcId and isFirst from the hidden data cells, so thisColIndex and miFixCol must match the
    ''' bound layout. A row without a wiId is ignored.
    ''' </summary>
    Private Sub dbGrid_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles dbGrid1.ItemCommand
        Dim eItem As System.Web.UI.WebControls.DataGridItem
        Dim bRet As Boolean

        Dim wiId As String
        Dim rcId As String
        Dim isFirst As Boolean

        Dim bReadOnly As Boolean, bHasOper As Boolean

        If Not (Me.ViewState("thisColIndex") Is Nothing) Then Me.thisColIndex = Me.ViewState("thisColIndex")
        eItem = e.Item
        Dim theXml As System.Xml.XmlElement

        theXml = Session("goOp")


        ' Column ordinals are restored from ViewState first, in case this handler runs with a
        ' fresh page instance.
        wiId = e.Item.Cells(thisColIndex.wiId + miFixCol).Text
        isFirst = (e.Item.Cells(thisColIndex.isFirst + miFixCol).Text = "2")
        rcId = e.Item.Cells(thisColIndex.rcId + miFixCol).Text

        If wiId = "" Then
            Exit Sub
        End If

        Dim theM As New ESCore.ESM
        theM.Connect(thisConn.m_state)
        theM.Connect(thisConn.m_state, thisConn.conn, 1)
        Select Case e.CommandName
            Case "dowi"
                ' MarkOpen reports through bHasOper whether the item already has an operator. In
                ' that case it is committed and then opened read-only.
                bRet = theM.MarkOpen(rcId, wiId, bReadOnly, bHasOper, 1)
                If Not (bRet) Then
                    errWindow.errDebug(Me, theM.errNumber - vbObjectError, theM.errDescription, True)
                    Exit Sub
                End If
                If bHasOper Then
                    Dim theOper As ESCommon.CESType_Operator
                    bRet = theM.CommitWorkItem(theOper, rcId, "", "", wiId)
                    If Not (bRet) Then
                        errWindow.errDebug(Me, theM.errNumber - vbObjectError, theM.errDescription, True)
                        Exit Sub
                    End If
                End If
                Dim url1 As String

                ' The target receives repref, rcId, wiId, the return URL, the tid and the
                ' read-only flag (1 when bHasOper is true).
                url1 = "../Appfunc/main.aspx?repref=" & System.Web.HttpUtility.UrlEncode(CStr(Session.Item("repref"))) & _
                        "&rcId=" & System.Web.HttpUtility.UrlEncode(rcId) & "&wiId=" & System.Web.HttpUtility.UrlEncode(wiId) & "&aepUrl=" & aepUrl & "&tid1=" & miTid & _
                        "&isReadOnly=" & IIf(bHasOper, 1, 0)
                If Not (bHasOper) Then Session.Item("dowi") = True

                If bHasOper AndAlso GetSettings("AutoRefreshWiTreeNode", "") = "1" Then
                    Dim js1 As String
                    js1 = "todoWi('" & System.Web.HttpUtility.JavaScriptStringEncode(url1) & "','" & bHasOper & "')"
                    errWindow.innerScript(Me, js1, "JavaScript", "showMsgClientScript", False, 1)
                    Exit Sub
                End If

                Response.Redirect(url1)
            ' The button text set by adjustMenu picks the action: S00087 calls RepearWorkItem with
            ' -1, S01038 calls ReleaseWorkItem. Any other text does nothing.
            Case "undo"
                Dim str_repeer As String = CType(e.CommandSource, System.Web.UI.WebControls.LinkButton).Text
                Select Case str_repeer
                    Case S00087
                        If Not (theM.RepearWorkItem(wiId, -1)) Then
                            errWindow.errDebug(Me, theM.errNumber - vbObjectError, rmFunc(S01041, str_repeer), True)
                            Exit Sub
                        End If
                    Case S01038
                        If Not (theM.ReleaseWorkItem(wiId)) Then
                            errWindow.errDebug(Me, theM.errNumber - vbObjectError, rmFunc(S01041, str_repeer), True)
                            Exit Sub
                        End If
                End Select
                ' Rebinds so the changed item's new state and button show, then pops a VBScript
                ' message box naming the action.
                setDbGrid()
                Dim resultst As String
                resultst = "MsgBox space(5) & """ & rmFunc(S01041, str_repeer) & """ & space(15), vbInformation+vbOKOnly,""" & S00147 & """" & vbCr
                errWindow.innerScript(Me, resultst, "vbscript", "showMsgClientScript", True, 0)
        End Select

    End Sub


    ''' <summary>
    ''' Styles each row of any grid bound here. Header-type rows (no DataItem) get header fonts and
    ''' optional nowrap. Data rows get date and length formatting, a byte count for the width
    ''' calculation, and hover scripts unless alternating colours are on.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim i64 As Int64
        Dim iItemCount As Int64
        Dim str4 As String
        Dim ComeAsc As System.Text.Encoding
        Dim m_iRecorder As Integer
        iItemCount = e.Item.Cells.Count()
        For i64 = 0 To iItemCount - 1
            With e.Item.Cells(CType(i64, Integer))
                ' Item font and colour are applied first to every cell and to a leading link
                ' control, since links do not take the cell's style.
                .Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                .Style.Add("color", thisstyle.HbgFontColor)
                If .Controls.Count > 0 Then
                    If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or _
                    String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                        CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                    ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                        CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString)
                        CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                    End If
                End If
            End With
        Next
        ' Rows without a DataItem are header, footer or pager rows. Their item styling is replaced
        ' with header styling, then the method returns.
        If e.Item.DataItem Is Nothing Then
            iItemCount = e.Item.Cells.Count()

            For i64 = 0 To iItemCount - 1
                With e.Item.Cells(CType(i64, Integer))
                    .Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                    .Style.Add("color", thisstyle.thbgFontColor)
                    If .Controls.Count > 0 Then
                        If String.Compare(.Controls(0).GetType.Name, "linkbutton", True) = 0 Or _
                        String.Compare(.Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                            CType(.Controls(0), LinkButton).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), LinkButton).Style.Add("color", thisstyle.thbgFontColor)
                        ElseIf String.Compare(.Controls(0).GetType.Name, "HyperLink", True) = 0 Then
                            CType(.Controls(0), HyperLink).Style.Add("font-size", thisstyle.thbgFontSize.ToString)
                            CType(.Controls(0), HyperLink).Style.Add("color", thisstyle.thbgFontColor)
                        End If
                    End If
                End With
            Next
            If Not mbStyleWrap Then
                iItemCount = e.Item.Cells.Count()
                For i64 = 0 To iItemCount - 1
                    With e.Item.Cells(CType(i64, Integer))
                        .Attributes.Remove("nowrap")
                        .Attributes.Add("nowrap", "nowrap")
                    End With
                Next
            End If

            Exit Sub
        End If
        iItemCount = e.Item.Cells.Count()
        m_iRecorder = 0
        ' Only data cells are formatted; the first miFixCol cells hold buttons and links. Empty or
        ' hidden cells are skipped.
        For i64 = miFixCol To iItemCount - 1

            If e.Item.Cells(CType(i64, Integer)).Visible Then

                str4 = e.Item.Cells(CType(i64, Integer)).Text.Trim
                If str4 = "" Then Continue For
                If IsDate(str4) Then
                    ' Text that merely looks like a date is formatted only when the DataTable
                    ' column is DateTime. DataItem is indexed by the data ordinal, i.e. the cell
                    ' index minus miFixCol.
                    If CStr(e.Item.DataItem(CType(i64 - miFixCol, Integer)).GetType.ToString).ToLower = "system.datetime" Then
                        ' An OLE date of 0 or less is an unset date and is blanked.
                        If CDate(str4).ToOADate <= 0 Then
                            e.Item.Cells(CType(i64, Integer)).Text = ""
                        Else
                            ' Midnight values show the date only. For example 00:00:00 on a date
                            ' shows just that date, while 14:05:00 keeps the full text.
                            If Hour(CDate(str4)) = 0 AndAlso Minute(CDate(str4)) = 0 AndAlso Second(CDate(str4)) = 0 Then
                                e.Item.Cells(CType(i64, Integer)).Text = CDate(str4).ToShortDateString
                            End If
                        End If
                        Continue For
                    End If
                End If
                ' Example: with mIMaxLen 50, an 80-character text shows its first 50 characters
                ' plus " ...".
                If (Len(str4) > mIMaxLen And mIMaxLen > 0) Then
                    e.Item.Cells(CType(i64, Integer)).Text = Left(str4, mIMaxLen) & " ..."
                End If

            End If
        Next
        ' Counts the row's text in bytes of the system default encoding. The count feeds
        ' varrayList for showGrid's width calculation.
        For i64 = 0 To iItemCount - 1
            ComeAsc = System.Text.Encoding.Default
            m_iRecorder = m_iRecorder + ComeAsc.GetByteCount(e.Item.Cells(CType(i64, Integer)).Text)
        Next
        varrayList.Add(m_iRecorder.ToString)
        ' With alternating colours, showGrid colours the rows after binding, so no hover script is
        ' added.
        If thisstyle.turnflag = "1" Then
            Exit Sub
        End If
        Dim k As Integer
        If (e.Item.ItemType = System.Web.UI.WebControls.ListItemType.Item Or _
                e.Item.ItemType = System.Web.UI.WebControls.ListItemType.AlternatingItem Or _
                e.Item.ItemType = System.Web.UI.WebControls.ListItemType.SelectedItem) Then

            ' When the selected colour differs from the hover colour, the shared rowHoverScript
            ' builds both handlers.
            If thisstyle.thselBgColor.Trim.ToLower <> thisstyle.thoverColor.Trim.ToLower Then
                e.Item.Attributes.Add("onmouseover", publicCls.rowHoverScript(thisstyle.thselBgColor.Trim.ToLower, thisstyle.thoverColor))
                e.Item.Attributes.Add("onmouseout", publicCls.rowHoverScript(thisstyle.thselBgColor.Trim.ToLower, thisstyle.thoutColor))
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & thisstyle.thoverColor & "'")
                ' Otherwise the mouse-out reset is skipped for the selected row (row 0 when none
                ' is selected), so the selected colour is not replaced by the plain item colour.
                k = dbGrid1.SelectedIndex
                If k < 0 Then k = 0
                If k <> e.Item.ItemIndex Then
                    e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & thisstyle.HbgColor & "'")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebinding rebuilds the detail tables for the newly selected row.
    ''' </summary>
    Private Sub dbGrid1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dbGrid1.SelectedIndexChanged
        setDbGrid()
    End Sub
    Private Sub btnGotoCond_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGotoCond.Click
        Response.Redirect("../Appfunc/dataCond.aspx?aepUrl=" & aepUrl)
    End Sub

    ''' <summary>
    ''' Copies the session grid style onto a grid's header, item and selected-item styles. Each set*
    ''' flag turns a font effect on only when it equals 1.
    ''' </summary>
    Public Sub DataStyleSet(ByVal g As System.Web.UI.WebControls.DataGrid)
        With g
            .SelectedItemStyle.BackColor = Drawing.Color.FromName(thisstyle.thselBgColor)
            .HeaderStyle.BackColor = Drawing.Color.FromName(thisstyle.thBgColor)
            .HeaderStyle.ForeColor = Drawing.Color.FromName(thisstyle.thbgFontColor)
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
                ' A header without underline gets the "delUnderline" CSS class instead of an
                ' explicit Underline = False.
                .HeaderStyle.CssClass = "delUnderline"
            End If
            If thisstyle.setStrikeout = 1 Then
                .HeaderStyle.Font.Strikeout = True
            Else
                .HeaderStyle.Font.Strikeout = False
            End If
            ' Header and item heights are parsed as units, so the style strings must be valid unit
            ' text.
            .HeaderStyle.Height = Unit.Parse(thisstyle.theight)
            If thisstyle.setClrj = 1 Then
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            .ItemStyle.BackColor = Drawing.Color.FromName(thisstyle.HbgColor)
            .ItemStyle.ForeColor = Drawing.Color.FromName(thisstyle.HbgFontColor)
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
            .ItemStyle.Height = Unit.Parse(thisstyle.Htheight)
        End With

    End Sub

    Protected Sub btnBatchDowi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBatchDowi.Click

        Dim ReadOnly1 As Boolean, HasOperate As Boolean, HasOperate1 As Boolean
        Dim objESM As New ESCore.ESM
        Dim Strrc1 As String, Strid1 As String
        objESM.Connect(thisConn.m_state)
        Dim j As Long
        lNum = 0
        lNoNum = 0
        lDealNum = 0

        ' Rows are read in grid order, so the wiId and rcId lists stay in the same order.
        For j = 0 To dbGrid1.Items.Count - 1
            Dim isCheck As System.Web.UI.HtmlControls.HtmlInputCheckBox
            Try
                ' A row without a checkbox in cell 0 ends the whole run before any checkout.
                isCheck = dbGrid1.Items(CInt(j)).Cells(0).Controls(0)
                If Not isCheck.Checked Then Continue For
            Catch ex As Exception : Exit Sub
            End Try
            lNum = lNum + 1
            Dim Wid1 As String = dbGrid1.Items(CInt(j)).Cells(thisColIndex.wiId + miFixCol).Text
            Dim Rcid1 As String = dbGrid1.Items(CInt(j)).Cells(thisColIndex.rcId + miFixCol).Text
            ' Items MarkOpen accepts have their wiId and rcId appended to comma-separated lists.
            If Not objESM.MarkOpen(Rcid1, Wid1, ReadOnly1, HasOperate1, 1) Then
                lNoNum = lNoNum + 1
            Else
                lDealNum = lDealNum + 1
                HasOperate = HasOperate Or HasOperate1
                inc.pubfunc.f_appItemToList(Wid1, Strid1, ",")
                inc.pubfunc.f_appItemToList(Rcid1, Strrc1, ",")
            End If
        Next
        ' One item with an operator blocks the whole batch; the rest are not checked out.
        If HasOperate Then
            errWindow.errDebug(Me, "", mRm.GetString("S01006"), True)
            Exit Sub
        End If
        If lDealNum = 0 Then
            errWindow.errDebug(Me, "", mRm.GetString("S01007"), True)
            Exit Sub
        End If
        ' CheckOut receives the rcId list and the wiId list built above.
        If Not HasOperate Then
            '移入待办，开始运行后台程序
            If Not objESM.CheckOut(Strrc1, Strid1) Then
                errWindow.errDebug(Me, objESM.errNumber - vbObjectError, objESM.errDescription, True)
                Exit Sub
            End If
        End If
        Dim js As String
        ' The batch page receives tid, repref and both id lists, URL-encoded. The URL is then
        ' JavaScript-encoded before being placed in the client call.
        js = "todoBatch.aspx?tid=" & System.Web.HttpUtility.UrlEncode(Session("tid1").ToString) & "&rtid=" & System.Web.HttpUtility.UrlEncode(Session("repref").ToString) & "&swiIds=" & System.Web.HttpUtility.UrlEncode(Strid1) & "&srcIds=" & System.Web.HttpUtility.UrlEncode(Strrc1)
        errWindow.innerScript(Me, "BatchDowiClick('" & System.Web.HttpUtility.JavaScriptStringEncode(js) & "')", "JavaScript", "showMsgClientScript", True, 1)
    End Sub

End Class
