' Shows a saved report as a paged, sortable DataGrid, styled from a style structure held in the
' session. Page_Load sets up ViewState and Session state on the first request, then calls
' setdbgrid. setdbgrid loads the query definition for the view id and fetches one page of rows
' through m_oQry. It passes them to showGrid, which copies them into a DataTable, binds it and
' recomputes the page count. The paging, go-to-page and sort handlers only change
' ViewState("CurrentPageIndex") or the sort string and then call setdbgrid again. ShowButton reads
' the same two ViewState keys to switch the navigation controls.
Imports ESWeb10.ESVbPub
Imports System.Data.SqlTypes
Imports ESCommon
Imports ESCore
Imports System.Configuration
Imports System.Xml
Imports System.Web.UI.WebControls

Partial Public Class Appfunc_view
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Filled from the "name" query string on the first request, then replaced by the query's own
    ''' Name each time setdbgrid loads the definition.
    ''' </summary>
    Public a_sRptName As String = ""


    ''' <summary>
    ''' True only when the HeaderStyleWrap setting is numeric and equal to 0. While it is False,
    ''' grid_itemDataBound marks every header or footer cell nowrap.
    ''' </summary>
    Private mbStyleWrap As Boolean = False
    ''' <summary>
    ''' Sort field and direction are parsed from ViewState("sortdbGrid1") by publicCls.getOrderInfo
    ''' and passed to GetData.
    ''' </summary>
    Private msOrdByFld As String = ""
    Private miOrdBy As Long = 0
    ''' <summary>
    ''' Cell text longer than this is cut to this length plus " ...". It defaults to 50 and can be
    ''' overridden by the numeric dataMaxLen setting. A value of 0 or less turns truncation off.
    ''' </summary>
    Private mIMaxLen As Integer = 50
    ''' <summary>
    ''' First cell index that grid_itemDataBound formats. It is also subtracted from the cell index
    ''' to find the matching DataItem column, so 0 maps cell i to column i.
    ''' </summary>
    Private miFixCol As Integer = 0
    ''' <summary>
    ''' Path of this page, handed to the condition page by btnGotoCond_Click.
    ''' </summary>
    Private aepUrl As String
    Dim varrayList As ArrayList = New ArrayList()
    ''' <summary>
    ''' Style settings read from Session("GridStyleStructure") on every load. All styling, the page
    ''' size and the width rules come from it.
    ''' </summary>
    Dim thisstyle As inc.styleInfo

    ''' <summary>
    ''' One query object serves both GetOne (definition) and GetData (rows). setdbgrid reads its
    ''' errNumber after each call.
    ''' </summary>
    Dim m_oQry As New ESCore.ESQry

    ''' <summary>
    ''' Converts the zero-based ViewState page index to the 1-based label. For example, index 0 with
    ''' PageCount 3 shows "1 / 3": First and Previous appear as plain labels, Next and Last as
    ''' buttons. With a single page, all four appear as labels.
    ''' </summary>
    Sub ShowButton()


        btnGo.Visible = True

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
        ' Compares the two label texts, so "3" = "3" means the last page is shown.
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
    ''' Toggles sorting on a column. The stored value is "field asc" or "field desc". Clicking the
    ''' same field flips it, for example "Name asc" becomes "Name desc". A different field, or a
    ''' stored value with no direction, starts at " asc". The key is "sort" plus the grid id, and
    ''' setdbgrid reads only "sortdbGrid1".
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim tmpstr, oldstr As String
        Dim strSort1 As String, strSort2 As String


        oldstr = ViewState("sort" & sender.id)
        If Not ((oldstr.ToLower.IndexOf(" desc") = -1) And (oldstr.ToLower.IndexOf(" asc") = -1)) Then
            ' The field is taken as the text before the first space, so a sort expression that
            ' contains a space never counts as the same column.
            strSort1 = oldstr.Substring(0, oldstr.IndexOf(" "))
            If strSort1 = e.SortExpression Then
                ' No " asc" here means the stored direction was desc, so the new direction becomes
                ' asc.
                If oldstr.ToLower.IndexOf(" asc") = -1 Then
                    strSort2 = " asc"
                Else
                    strSort2 = " desc"
                End If
            Else
                strSort2 = " asc"
            End If
        Else
            strSort2 = " asc"
        End If

        ViewState("sort" & sender.id) = e.SortExpression + strSort2

        '2007-09-09修改排序bug
        setdbgrid(Session("viewId"))
    End Sub

    ''' <summary>
    ''' Clamps the typed page number to 1..PageCount before storing it zero-based. Non-numeric input
    ''' becomes 1. With PageCount 5, typing 9 gives page 5, which is index 4.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If Not (IsNumeric(txtCurPage.Text)) Then
            txtCurPage.Text = 1
        End If
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If

        ViewState("CurrentPageIndex") = txtCurPage.Text - 1
        setdbgrid(Session("viewId"))
    End Sub

    ''' <summary>
    ''' The CommandArgument moves the 1-based label. Previous and Next do no bounds check here; they
    ''' rely on ShowButton hiding those buttons at the first and last page. The label is then turned
    ''' back into the zero-based index before reloading.
    ''' </summary>
    Public Sub PageChange(ByVal sender As Object, ByVal e As CommandEventArgs)
        Dim iPageSum As Integer

        Select Case e.CommandArgument
            Case "first"
                lblCurPage.Text = 1
            Case "pre"
                lblCurPage.Text -= 1
            Case "next"
                lblCurPage.Text += 1
            Case "last"
                lblCurPage.Text = ViewState("PageCount")
        End Select

        ViewState("CurrentPageIndex") = lblCurPage.Text - 1
        setdbgrid(Session("viewId"))
    End Sub

    ''' <summary>
    ''' Runs before any postback event handler. On a paging or sort postback the grid is therefore
    ''' bound here with the old state, then bound again by the handler.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim grpFilterFldId As String
        Dim grpFilterValue As String
        ' With no connection in the session, it reports an error and stops before any grid work.
        If Session.Item("conn") Is Nothing Then
            errWindow.errDebug(Me, 44, mRm.GetString("S00272"), True)
            DataBind()
            Exit Sub
        End If


        If Not (mRm Is Nothing) Then Page.DataBind()

        aepUrl = "../Appfunc/view.aspx"


        If ConfigurationManager.AppSettings("dataMaxLen") Is Nothing Then
        Else
            If IsNumeric(ConfigurationManager.AppSettings("dataMaxLen")) Then
                mIMaxLen = CInt(ConfigurationManager.AppSettings("dataMaxLen"))
            End If
        End If

        If Not ConfigurationManager.AppSettings("HeaderStyleWrap") Is Nothing Then
            If IsNumeric(ConfigurationManager.AppSettings("HeaderStyleWrap")) Then
                mbStyleWrap = (CDbl(ConfigurationManager.AppSettings("HeaderStyleWrap")) = CDbl(0))
            End If
        End If

        Dim myStyleInfo As inc.styleInfo

        ' If the session holds no style structure, the local myStyleInfo is used instead, and it
        ' is never assigned.
        thisstyle = If(Session("GridStyleStructure"), myStyleInfo)

        If (Me.IsPostBack = False) Then
            ViewState("CurrentPageIndex") = 0

            If (Not Request.QueryString("ifHasCond") Is Nothing) Then
                ViewState("ifHasCond") = Request.QueryString("ifHasCond")
            Else
                ViewState("ifHasCond") = ""
            End If

            ' An ifHasCond of "1" means the request comes back from the condition page. The
            ' earlier Session("viewId") and report name are then kept instead of being re-read
            ' from the query string.
            If ViewState("ifHasCond") = "" Then
                '增加报表名称显示。
                If (Not Request.QueryString("name") Is Nothing) Then
                    a_sRptName = Server.UrlDecode(Request.QueryString("name"))
                End If

                If (Not Request.QueryString("repref") Is Nothing) Then
                    Session("viewId") = Request.QueryString("repref")
                Else
                    ' A missing repref selects view id 0.
                    Session("viewId") = 0
                End If

            End If

            ViewState("sortdbGrid1") = ""



            '在从res menu中首次进入查询报表时把Session中的data condition重新清空

            If (ViewState("ifHasCond") <> "1") Then
                ' The data condition is cleared on every first entry except the return from the
                ' condition page, so an old filter is not carried into another report.
                Session("DataCond") = ""
            End If
            '从left_begin传入的group过滤条件。
            '　if the page has just been transfered from left_begin.aspx. then clean the grpFilter. else it must be transfered from
            '　subgroup report or fieldfilter;

            If Not (Request.UrlReferrer Is Nothing) Then
                If Not (Request.UrlReferrer.LocalPath Is Nothing) Then
                    ' IndexOf must be greater than 0: a referrer path containing left_begin.aspx
                    ' after its first character clears the group filter.
                    If Not (Request.UrlReferrer.LocalPath.IndexOf("left_begin.aspx") <= 0) Then
                        Session("grpFilter") = ""
                    End If
                End If
            End If

            ' A new group filter is built only when both fldId and fldV are non-empty. Otherwise
            ' any filter already in the session stays in force.
            If Not (Request.QueryString("fldId") Is Nothing) Then
                grpFilterFldId = Request.QueryString("fldId")


                If Not (grpFilterFldId Is Nothing) Then
                    If Not (grpFilterFldId.Length <= 0) Then
                        grpFilterValue = Request.QueryString("fldV")
                        If Not (grpFilterValue Is Nothing) Then
                            If Not (grpFilterValue.Length <= 0) Then
                                Session("grpFilter") = publicCls.makeGrpFilter(grpFilterFldId, grpFilterValue, True)

                            End If
                        End If

                    End If


                End If
            End If


            setdbgrid(Session("viewId"))
        Else
            setdbgrid(Session("viewId"))
        End If
    End Sub
    ''' <summary>
    ''' Loads the definition, fetches page CurrentPageIndex+1 and shows it. Any failure or empty
    ''' result jumps to label, which hides the grid and resets paging to one page.
    ''' </summary>
    Sub setdbgrid(ByVal viewId As Integer)
        Dim psize As Integer

        Dim iStartRow As Long
        Dim sFilter As String

        Dim colNames As String
        Dim i As Integer

        Dim msFldName As String


        Dim liRecordNum As Long
        Dim rs As ESCommon.IRecordset
        Dim sGrpFilter As String
        Dim sqlFilter As String

        m_oQry.conn(thisConn.m_state)
        ' Reads the definition for the current user. The export control's visibility follows the
        ' query's bExport flag.
        If Not m_oQry.GetOne(1, viewId, thisConn.m_state.userId, False) Then
            errWindow.errDebug(Me, m_oQry.errNumber - vbObjectError, m_oQry.errDescription, True)
            GoTo label
        Else
            If m_oQry.bExport Then
                export.Visible = True
            Else
                export.Visible = False
            End If
        End If

        a_sRptName = m_oQry.Name

        msFldName = ""

        publicCls.getOrderInfo(ViewState("sortdbGrid1"), msOrdByFld, miOrdBy)

        sFilter = ""
        iStartRow = 0
        sGrpFilter = ""

        ' The saved data condition applies only when the page was reached with ifHasCond "1".
        If ViewState("ifHasCond") = "1" Then
            sFilter = Session("DataCond")
        End If
        psize = thisstyle.pageSize

        sGrpFilter = Session("grpFilter") '用户定义(View)阶段需要看到的统一的“用户组”内容。2007.10
        If sGrpFilter Is Nothing Then
            sGrpFilter = ""
        End If
        colNames = ""

        ' colNames starts empty and is then handed to showGrid as its hidden-column list.
        ' iStartRow starts at 0.
        rs = m_oQry.GetData(viewId, psize, ViewState("CurrentPageIndex") + 1, sFilter, sGrpFilter, False, colNames, msOrdByFld, miOrdBy, iStartRow)


        If m_oQry.errNumber <> 0 Then
            errWindow.errDebug(Me, m_oQry.errNumber - vbObjectError, m_oQry.errDescription, True)
            GoTo label
        End If
        If Not (rs Is Nothing) Then
            If rs.EOF Then GoTo label
            ' If iStartRow is still 0 after GetData, the recordset's TotalCount becomes the record
            ' total used for the page count.
            If iStartRow = 0 Then iStartRow = rs.TotalCount
            showGrid(dbGrid1, rs, colNames, iStartRow)
            ' Stored as "key|value;" pairs for the export feature. Anything that parses it must
            ' use these exact keys, including "OrdByFld=".
            Session("exportPara") = "viewId|" & viewId & ";" &
            "iPageSize|" & psize & ";" &
            "CurrentPageIndex|" & ViewState("CurrentPageIndex") + 1 & ";" &
            "sFilter|" & sFilter & ";" &
            "sGrpFilter|" & sGrpFilter & ";" &
            "OrdByFld=|" & msOrdByFld & ";" &
            "OrdBy|" & miOrdBy
        Else
' Reached by falling through for a Nothing recordset, or by GoTo after a failed load, an error or
' an empty result.
label:
            dbGrid1.Visible = False
            Me.lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            ' The button back to the condition page stays visible only when a condition was in
            ' use.
            If ViewState("ifHasCond") <> "1" Then
                btnGotoCond.Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a DataTable with one column per recordset field and fills it with the current page's
    ''' rows. It binds the table, sets the grid width and zebra rows, and hides the columns named by
    ''' GetHiddenCols. lRecordNum is the total record count across all pages.
    ''' </summary>
    Private Sub showGrid(ByVal g As DataGrid, ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String, ByVal lRecordNum As Long)
        Dim i As Integer
        Dim j As Integer
        Dim colH As String
        Dim cls As colIndex
        Dim fldName As String

        '2007.10.16.mod
        If rs.EOF Then Exit Sub

        colH = ""

        Try
            '2007.10.16.mod
            colH = ESVbPub.GetHiddenCols(rs, cls, hiddenCols, False, lRecordNum)
            Dim dt As New DataTable()
            Dim drIndex As Integer

            Dim iRecNum As Integer
            For i = 0 To rs.FieldCount - 1
                fldName = rs.get_FieldName(i)
                dt.Columns.Add(fldName)
                dt.Columns(dt.Columns.Count - 1).AllowDBNull = True
                '2007.10.16.moded 修改DateTime赋值问题
                If rs.get_FieldType(i) = 4 Then
                    dt.Columns(dt.Columns.Count - 1).DataType = System.Type.GetType("System.DateTime")
                End If
            Next
            '获取页面数量
            '2007.10.16  Modi取每页纪录数
            iRecNum = thisstyle.pageSize
            lblRecordNum.Text = lRecordNum
            ' Page count is ceiling(total / page size), but at least 1. For example, 45 records at
            ' 20 per page gives 3 pages, and 0 records gives 1.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / iRecNum))
            ' Keeps the stored index inside the new page count, for example after a filter shrinks
            ' the result.
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If

            drIndex = 0
            Do While Not (rs.EOF Or rs.BOF)
                Dim valList As DataRow = dt.NewRow()
                For j = 0 To rs.FieldCount - 1
                    valList(j) = rs.get_Fields(j)
                Next

                dt.Rows.Add(valList)
                rs.moveNext()
                drIndex += 1
            Loop

            Dim dv As DataView

            dv = New DataView(dt)

            Dim dg As DataGrid = g
            DataStyleSet(g)
            dg.DataSource = dv
            dg.PageSize = iRecNum
            ' Must be attached before DataBind, because the handler styles each item as it is
            ' created.
            AddHandler dg.ItemDataBound, AddressOf grid_itemDataBound

            dg.DataBind()


            ' A setHWeight of "1" gives a fixed 96% width. Otherwise the width in pixels is the
            ' largest numeric entry in varrayList times (font size − 1), using the larger of the
            ' item and header fonts. For example, 30 with fonts 12 and 14 gives 330 and 390, so
            ' 390 is used.
            If (thisstyle.setHWeight = "1") Then
                dg.Width = System.Web.UI.WebControls.Unit.Parse("96%")
            Else
                Dim datastrLen As Integer
                Dim headstrLen As Integer
                Dim gridstrLen As Integer
                Dim gridfontrLen As Integer
                For i = 0 To varrayList.Count - 1
                    If Val(varrayList(i)) > datastrLen Then datastrLen = Val(varrayList(i))
                Next

                gridfontrLen = datastrLen * (Val(thisstyle.thbgFontSize) - 1)
                headstrLen = datastrLen * (Val(thisstyle.HbgFontSize) - 1)
                If (gridfontrLen > headstrLen) Then
                    dg.Width = System.Web.UI.WebControls.Unit.Parse(gridfontrLen.ToString())
                Else
                    dg.Width = System.Web.UI.WebControls.Unit.Parse(headstrLen.ToString())
                End If
            End If

            ' With sorting allowed, the header texts are updated from the current sort string by
            ' publicCls.setGridHeaderText.
            If dg.AllowSorting Then
                publicCls.setGridHeaderText(g, Me.ViewState("sortdbGrid1"))
            End If

            dg.Attributes.Add("style", "border:1px;margin-top: 20px;margin-left: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            dg = Nothing
        Catch exp As XmlException
            errWindow.errDebug(Me, exp.LineNumber, exp.Message, True)
            Me.lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch exp As Exception
            errWindow.errDebug(Me, -3001, exp.Message, True)
            Me.lblRecordNum.Text = 0
            ViewState("PageCount") = 1
            Me.ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        End Try


        ' Rows 0, 2, 4 and so on get turnColor1, and odd rows get turnColor2.
        If (thisstyle.turnflag = "1") Then
            Dim ostrlen As Integer
            Dim rowstr As Integer
            ostrlen = g.Items.Count()
            For rowstr = 0 To ostrlen - 1
                If (rowstr Mod 2 = 0) Then
                    g.Items(rowstr).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                Else
                    g.Items(rowstr).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                End If
            Next
        End If

        ' Called after showGrid has updated PageCount and the clamped index, so the navigation
        ' matches the bound page.
        ShowButton()
        '2007.10.16.moded
        Dim hiddenColLIst As String

        '2007.10.16.mod
        If colH.Length > 0 Then
            ESVbPub.setGridHiddenCols(g, colH, 0)
        End If

    End Sub
    ''' <summary>
    ''' Styles every grid item as it is bound. Every cell first gets the item font, and any leading
    ''' LinkButton or HyperLink gets it too. Items with no DataItem, such as the header and footer,
    ''' then get the header font and, while mbStyleWrap is False, nowrap before returning. Data rows
    ''' get hover scripts and value formatting.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim i As Long
        Dim showstr As String
        Dim cells As Long
        cells = e.Item.Cells.Count() '取总栏数
        Dim l As System.Web.UI.WebControls.LinkButton
        For i = 0 To cells - 1
            Dim l2 As System.Web.UI.WebControls.TableCell
            l2 = e.Item.Cells(i)
            l2.Style.Add("font-size", thisstyle.HbgFontSize.ToString())
            l2.Style.Add("color", thisstyle.HbgFontColor)
            If (l2.Controls.Count > 0) Then
                If (String.Compare(l2.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(l2.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0) Then
                    CType(l2.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                    CType(l2.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                ElseIf (String.Compare(l2.Controls(0).GetType().Name, "HyperLink", True) = 0) Then
                    CType(l2.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                    CType(l2.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                End If
            End If
            l2 = Nothing
        Next


        If e.Item.DataItem Is Nothing Then
            cells = e.Item.Cells.Count() '取总栏数
            For i = 0 To cells - 1
                Dim l2 As System.Web.UI.WebControls.TableCell
                l2 = e.Item.Cells(i)
                l2.Style.Add("font-size", thisstyle.thbgFontSize.ToString())
                l2.Style.Add("color", thisstyle.thbgFontColor)
                If (l2.Controls.Count > 0) Then
                    If (String.Compare(l2.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(l2.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0) Then
                        CType(l2.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("font-size", thisstyle.thbgFontSize.ToString())
                        CType(l2.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("color", thisstyle.thbgFontColor)
                    ElseIf (String.Compare(l2.Controls(0).GetType().Name, "HyperLink", True) = 0) Then
                        CType(l2.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("font-size", thisstyle.thbgFontSize.ToString())
                        CType(l2.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("color", thisstyle.thbgFontColor)
                    End If
                End If
                l2 = Nothing
            Next

            '若没设置表头内容不换行，则依照网页及浏览器限制自动换行显示内容。
            If Not mbStyleWrap Then
                cells = e.Item.Cells.Count() '取总栏数
                For i = 0 To cells - 1
                    Dim l1 As System.Web.UI.WebControls.TableCell
                    l1 = e.Item.Cells(i)
                    ' Removing the attribute first keeps a single nowrap attribute on each cell.
                    l1.Attributes.Remove("nowrap")
                    l1.Attributes.Add("nowrap", "nowrap")
                    l1 = Nothing
                Next
            End If

            Exit Sub
        End If


        If (e.Item.ItemType() = System.Web.UI.WebControls.ListItemType.Item Or e.Item.ItemType() = System.Web.UI.WebControls.ListItemType.AlternatingItem Or e.Item.ItemType() = System.Web.UI.WebControls.ListItemType.SelectedItem) Then
            ' If the selected colour differs from the hover colour, the scripts skip a row whose
            ' inline background equals the selected colour. Otherwise they simply switch between
            ' the hover colour and the item background.
            If (thisstyle.thselBgColor.Trim().ToLower() <> thisstyle.thoverColor.Trim().ToLower()) Then
                e.Item.Attributes.Add("onmouseover", "if('" + thisstyle.thselBgColor.Trim().ToLower() + "'!=this.style.backgroundColor){this.style.backgroundColor='" + thisstyle.thoverColor + "'}")
                e.Item.Attributes.Add("onmouseout", "if('" + thisstyle.thselBgColor.Trim().ToLower() + "'!=this.style.backgroundColor){this.style.backgroundColor='" + thisstyle.thoutColor + "'}")
            Else
                e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" + thisstyle.thoverColor + "'")
                e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" + thisstyle.HbgColor + "'")
            End If
        End If


        cells = e.Item.Cells.Count() '取总栏数
        For i = miFixCol To cells - 1 ' limit
            If e.Item.Cells(i).Visible Then
                showstr = e.Item.Cells(i).Text.Trim() '取栏位值
                If showstr <> "" Then
                    Dim dt As DataRowView
                    ' A value is reformatted only if it parses as a date and its DataTable column
                    ' is DateTime. A time of exactly midnight is then shown as the short date
                    ' alone. Other long text is cut, for example an 80-character value with the
                    ' limit at 50 shows 50 characters plus " ...".
                    If IsDate(showstr) And (e.Item.DataItem(CInt(i - miFixCol)).GetType().ToString().ToLower() = "system.datetime") Then
                        If Hour(showstr) = 0 And Minute(showstr) = 0 And Second(showstr) = 0 Then
                            e.Item.Cells(i).Text = CDate(showstr).ToShortDateString
                        End If
                    ElseIf Len(showstr) > mIMaxLen And mIMaxLen > 0 Then
                        e.Item.Cells(i).Text = Left(showstr, mIMaxLen) + " ..."
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Opens the condition page with isView=1 and this page's path as aepUrl.
    ''' </summary>
    Private Sub btnGotoCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoCond.Click
        Response.Redirect("dataCond.aspx?isView=1" & "&aepUrl=" & aepUrl)
    End Sub
    ''' <summary>
    ''' Applies the style structure to the grid. Header style comes from the th* fields with
    ''' setBold, setItalic and the other header flags. Item style comes from the Hbg* fields with
    ''' the setH* flags. A flag counts as on only when it equals 1, and the heights are parsed as
    ''' Unit strings.
    ''' </summary>
    Sub DataStyleSet(ByVal g As DataGrid)
        g = g
        g.SelectedItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thselBgColor) '获取选中时颜色
        g.HeaderStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thBgColor) '设置样式头尾背景颜色
        g.HeaderStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.thbgFontColor)
        g.HeaderStyle.Font.Name = thisstyle.thbgFontName '设置样式头尾字体
        If thisstyle.setBold = 1 Then '统一设置样式头尾为粗体,否则
            g.HeaderStyle.Font.Bold = True
        Else
            g.HeaderStyle.Font.Bold = False
        End If
        If thisstyle.setItalic = 1 Then '统一设置样式头尾为斜体,否则
            g.HeaderStyle.Font.Italic = True
        Else
            g.HeaderStyle.Font.Italic = False
        End If
        If thisstyle.setOverline = 1 Then '统一设置样式头尾为上划线,否则
            g.HeaderStyle.Font.Overline = True
        Else
            g.HeaderStyle.Font.Overline = False
        End If
        If thisstyle.setUnderline = 1 Then '统一设置样式头尾为下划线,否则
            g.HeaderStyle.Font.Underline = True
        Else
            g.HeaderStyle.Font.Underline = False
        End If
        If thisstyle.setStrikeout = 1 Then '统一设置样式头尾为中划线,否则
            g.HeaderStyle.Font.Strikeout = True
        Else
            g.HeaderStyle.Font.Strikeout = False
        End If
        g.HeaderStyle.Height = System.Web.UI.WebControls.Unit.Parse(thisstyle.theight) '设置表头高
        If thisstyle.setClrj = 1 Then '统一设置样式头尾为居中,否则
            g.HeaderStyle.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
        Else
            g.HeaderStyle.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
        End If
        g.ItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.HbgColor) '设置样式头尾颜色
        g.ItemStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.HbgFontColor)
        g.ItemStyle.Font.Name = thisstyle.HbgFontName
        If (thisstyle.setHBold = 1) Then
            g.ItemStyle.Font.Bold = (True)
        Else
            g.ItemStyle.Font.Bold = (False)
        End If
        If thisstyle.setHItalic = 1 Then
            g.ItemStyle.Font.Italic = True
        Else
            g.ItemStyle.Font.Italic = False
        End If
        If thisstyle.setHOverline = 1 Then
            g.ItemStyle.Font.Overline = True
        Else
            g.ItemStyle.Font.Overline = False
        End If
        If thisstyle.setHUnderline = 1 Then
            g.ItemStyle.Font.Underline = True
        Else
            g.ItemStyle.Font.Underline = False
        End If
        If thisstyle.setHStrikeout = 1 Then
            g.ItemStyle.Font.Strikeout = True
        Else
            g.ItemStyle.Font.Strikeout = False
        End If
        If thisstyle.setHClrj = 1 Then '统一设置样式头尾颜色
            g.ItemStyle.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Center
        Else
            g.ItemStyle.HorizontalAlign = System.Web.UI.WebControls.HorizontalAlign.Left
        End If
        g.ItemStyle.Height = System.Web.UI.WebControls.Unit.Parse(thisstyle.Htheight)
        g = Nothing
    End Sub

End Class
