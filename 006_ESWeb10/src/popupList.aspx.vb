Imports System.Web.UI.WebControls
Imports System.Web.HttpUtility
Imports ESWeb10.publicCls
Imports ESWeb10.inc.filCls
Imports ESWeb10.ESDataGrid

Partial Class popupList
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' thisBookData is taken from the session hashtable by the book key. thisBook is its thisBook
    ''' property, which supplies RtId, kk, RcId and wftName to every list query and to the rule
    ''' agent.
    ''' </summary>
    Private thisBookData As BookData, thisBook As BookProp
    ''' <summary>
    ''' Filled from Session("bookDatas") in Page_Init1, so it is ready before Page_Load looks up the
    ''' entry for the "k" key.
    ''' </summary>
    Dim mhBookDatas As Hashtable 'cells保存在其中
    ''' <summary>
    ''' Set only when editing a report, from the "data" query value through joinClnArrvToSession.
    ''' getParasD hands it to Rules.getTreeParams to resolve parameter values.
    ''' </summary>
    Private moArrv As ArrayList
    ''' <summary>
    ''' Parsed in dtGrid_ItemDataBound. The first element is a base column and each later element is
    ''' an offset added to it; for example "1|2|4" hides cells 3 and 5 of every grid row.
    ''' </summary>
    Dim msHidden As String '客户端隐藏字段，用|隔开，第一个值是基准列号
    ''' <summary>
    ''' Built in makeArrV by appending each target field id of the fill spec, then written to the
    ''' client as the fillFlds variable.
    ''' </summary>
    Dim msFillFlds As String = "" '要填入的列
    ''' <summary>
    ''' Taken from the lTotalSize that GetHiddenCols returns in showGrid, then formatted into
    ''' msdesc.
    ''' </summary>
    Dim mlNum As Long = 0 '记录数

    ''' <summary>
    ''' Public so the page's data-binding expressions can read it. It is the S00419 resource text
    ''' with the record count filled in by rmFunc.
    ''' </summary>
    Public msdesc As String = "" '记录数
    ''' <summary>
    ''' S00424 resource text filled with ViewState("TabNum"), the number of cells computed in
    ''' initPara.
    ''' </summary>
    Public msdesc1 As String = "" '行列数
    Dim msRtfId As String = "" 'rtf ID
    ''' <summary>
    ''' From the "paras" query value, a comma-separated list matched by position to the template's
    ''' tpara field list in getParasD.
    ''' </summary>
    Dim msParas As String = "" '查询参数
    Dim msTaskName As String = "" '流程'名用于定位方案

    ''' <summary>
    ''' Loaded in initPara, only when editing a report, from the decrypted thisBookData.TpXml.
    ''' getParasD and makeArrV query it with XPath, so both depend on initPara having run earlier in
    ''' the same request.
    ''' </summary>
    Dim moTpXml As New System.Xml.XmlDocument '模板xml对象
    Dim moTpRoot As System.Xml.XmlElement '模板xml根对象
    ''' <summary>
    ''' Owner document for the elements getParasD creates. The "d" element built from it is passed
    ''' straight to RcXml2LocalDB rather than appended here.
    ''' </summary>
    Dim moRcXml As New System.Xml.XmlDocument() '临时xml，表示“要填入的内容”

    ''' <summary>
    ''' Created on demand by GetListObj and reused for the rest of the request. makeArrV and
    ''' BuildTree read it without calling GetListObj, relying on the earlier calls made in
    ''' Page_Load.
    ''' </summary>
    Private a_oList As ESCore.ESStdList
    Private m_sExpSpec As String
    Private sh As Integer, r As Integer, c As Integer '所选单元格所在行列
    ''' <summary>
    ''' Parallel lists indexed by search row. setOpDll and textBox_Changed address the same index in
    ''' each list.
    ''' </summary>
    Dim moSName As New ArrayList, moSOp As New ArrayList, moSValue As New ArrayList
    ''' <summary>
    ''' initPara leaves t and f set to the table and field where "F" + msRtfId was found.
    ''' GetSpecOfList and makeArrV then read the field's filter, fill spec, HeadMark and sheet, and
    ''' the table's style.
    ''' </summary>
    Dim t As ESCore.ESxlTable
    Dim f As ESCore.ESxlField
    ''' <summary>
    ''' Filled by getOrderInfo from the stored sort text before every Execute call.
    ''' </summary>
    Dim sOrdByFld As String = ""
    Dim iOrdBy As Long = 0
    ''' <summary>
    ''' Cleared in Page_Load when the "k" key is empty. That skips the template XML, the session
    ''' cell array and the cell values in arrV.
    ''' </summary>
    Dim isAddReport As Boolean = True '是编辑自定义报表

    ''' <summary>
    ''' Shows the first/previous and next/last buttons, or their disabled labels, from the
    ''' zero-based CurrentPageIndex and PageCount. For example, index 0 with PageCount 1 shows only
    ''' labels at both ends.
    ''' </summary>
    Private Sub ShowButton()
        btnGo.Visible = True
        lblCurPage.Text = ViewState("CurrentPageIndex") + 1
        lblPageNum.Text = ViewState("PageCount")
        If CDbl(lblCurPage.Text) = 1 Then
            '首页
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
        ' Compares the two label texts as strings, so "3" = "3" marks the last page.
        If lblCurPage.Text = lblPageNum.Text Then
            '尾页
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

#Region "排序"
    ''' <summary>
    ''' Toggles the direction when the same column is clicked again and starts at ascending for a
    ''' new column. For example, a stored "Name asc" plus a click on Name gives "Name desc", while a
    ''' click on Age gives "Age asc". An empty stored value, as set on first load, gives ascending.
    ''' </summary>
    Public Sub dataGridSort(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        Dim tmpsort As String = ViewState("sort" & sender.id)
        Dim sortFld As String
        Dim sortWay As String

        If Not (tmpsort.ToLower.IndexOf(" desc") = -1 And tmpsort.ToLower.IndexOf(" asc") = -1) Then
            ' The column name is the text before the first space of the stored "column direction"
            ' value.
            sortFld = tmpsort.Substring(0, tmpsort.IndexOf(" "))
            If sortFld = e.SortExpression Then
                If tmpsort.ToLower.IndexOf(" asc") = -1 Then
                    sortWay = " asc"
                Else
                    sortWay = " desc"
                End If
            Else
                sortWay = " asc"
            End If
        Else
            sortWay = " asc"
        End If
        ViewState("sort" & sender.id) = e.SortExpression & sortWay
        setdbgrid()
    End Sub
#End Region

    ''' <summary>
    ''' Clamps the typed page into 1..PageCount, and non-numeric input becomes 1. With PageCount 4,
    ''' typing 9 gives page 4 and index 3.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        If Not IsNumeric(txtCurPage.Text) Then txtCurPage.Text = 1
        If txtCurPage.Text > ViewState("PageCount") Then
            txtCurPage.Text = ViewState("PageCount")
        ElseIf txtCurPage.Text < 1 Then
            txtCurPage.Text = 1
        End If
        ViewState("CurrentPageIndex") = CDbl(txtCurPage.Text) - 1
        setdbgrid()
    End Sub

    ''' <summary>
    ''' Adjusts the label's page number from the command argument through implicit numeric
    ''' conversion of the label text, then requeries. showGrid pulls back an index that is past the
    ''' last page.
    ''' </summary>
    Public Sub PageChange(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.CommandEventArgs)
        Dim commArg As Object = e.CommandArgument
        If commArg = "first" Then
            lblCurPage.Text = 1
        ElseIf commArg = "pre" Then
            lblCurPage.Text -= 1
        ElseIf commArg = "next" Then
            lblCurPage.Text += 1
        ElseIf commArg = "last" Then
            lblCurPage.Text = ViewState("PageCount")
        Else
        End If
        ViewState("CurrentPageIndex") = CDbl(lblCurPage.Text) - 1
        setdbgrid()
    End Sub

    ''' <summary>
    ''' Runs at Init so the shared session hashtable is available to Page_Load and the event
    ''' handlers.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        mhBookDatas = Session("bookDatas")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a session connection no list can be queried, so the page shows an error and
        ' stops.
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If
            Exit Sub
        End If
        If Not IsPostBack Then
            ' Stored only on the first request; postbacks read the key back from ViewState.
            ViewState("thisBookKey") = Request.QueryString("k")
        End If
        If ViewState("thisBookKey") <> "" Then thisBookData = mhBookDatas(ViewState("thisBookKey"))
        thisBook = thisBookData.thisBook
        ' An empty key means data-selection mode. The report type comes from the "rtId" query
        ' value instead of the book entry.
        If ViewState("thisBookKey") = "" Then
            '如果是数据选取
            isAddReport = False
            thisBook.RtId = Request.QueryString("rtId").ToString
        End If

        If isAddReport Then
            Try
                ' Merges the client's cell data into the session. On failure the error is shown
                ' and the page stops before any grid is built.
                moArrv = inc.mainfunc.joinClnArrvToSession(Request.QueryString("data"), Page, ViewState("thisBookKey"), True)
            Catch ex As Exception
                '出现异常
                errWindow.errDebug(Me, -3001, ex.Message)
                Exit Sub
            End Try
        End If

        '----------------------
        If IsPostBack Then
            '-- 判断是否多选，多选的话，需要在第一列内增加复选框
            If ViewState("isMultiSel") Then
                ' On postback the grid rebuilds its items from ViewState without raising
                ' ItemDataBound, so the per-row checkbox literals must be added again. The onclick
                ' flips the state back, so a direct click on the box leaves it unchanged.
                For Each oRow As System.Web.UI.WebControls.DataGridItem In dtGrid.Items
                    If oRow.ItemIndex >= 0 Then
                        oRow.Cells(0).Controls.Add(New System.Web.UI.LiteralControl("<input type='checkbox' onclick='this.checked=!this.checked'/>"))
                    End If
                Next
            End If
        Else
            ' The first request depends on this order. initPara loads the template, list spec,
            ' field, table and TabNum. BuildTree needs ExpSpec, makeArrV needs f, t and the cached
            ' list, and the descriptions need mlNum and TabNum.
            ViewState("sort" & dtGrid.ID) = ""
            txtPageSize.Text = 50
            If Not initPara() Then Exit Sub
            ' Cleared so that btnSearch_Click copies an empty filter until a search value has been
            ' stored in the session.
            Session("filter") = "" '只有按下查询按钮filter才会赋值
            BuildTree()
            Call setdbgrid(True)
            makeArrV() 'js生成列号
            setSearchDll() '设置查询下拉列表框
            msdesc = rmFunc(mRm.GetString("S00419"), mlNum.ToString)
            msdesc1 = rmFunc(mRm.GetString("S00424"), ViewState("TabNum").ToString)
            Me.Page.DataBind()
        End If

        ' The script is built once by makeArrV and kept in ViewState. Registering it through
        ' ScriptManager on every request re-runs it after partial UpdatePanel postbacks too.
        ScriptManager.RegisterStartupScript(UpdatePanel1, Me.GetType(), "initArrV", ViewState("arrV"), True)

    End Sub

    Private Function initPara() As Boolean
        ViewState("name") = Request.QueryString("name")
        If Request.QueryString("t") IsNot Nothing And Request.QueryString("t") <> "" Then
            sh = CInt(Request.QueryString("t"))
        End If
        If Request.QueryString("r") IsNot Nothing And Request.QueryString("r") <> "" Then
            r = CInt(Request.QueryString("r"))
        End If
        If Request.QueryString("c") IsNot Nothing And Request.QueryString("c") <> "" Then
            c = CInt(Request.QueryString("c"))
        End If
        msRtfId = Request.QueryString("id")
        msParas = Request.QueryString("paras")

        Dim np As Integer, nR As Integer
        Dim mcrd As System.Xml.XmlElement
        If isAddReport Then
            '实现模板treexml对象，并获取控件信息
            Dim sXml As String = PubWeb.Decrypt(thisBookData.TpXml, PubWeb.esSec_op.kos_clnConvert)
            moTpXml.LoadXml(sXml)
            moTpRoot = moTpXml.DocumentElement
            '文件信息
            '首先获取单元格区域
            mcrd = moTpRoot.SelectSingleNode("ts/t/f[@sh=" & sh + 1 & " and @r1<=" & r & " and @r2>=" & r & " and @c1<=" & c & " and @c2>=" & c & "]")

            If mcrd Is Nothing Then
            End If
        End If

        ' Loads all tables of the report type. When editing a report the live connection is passed
        ' to GetAll as well.
        Dim tabs As New ESCore.ESxlTables()
        tabs.connect(thisConn.m_state, thisConn.conn)
        If isAddReport Then
            tabs.GetAll(thisBook.RtId, thisConn.conn)
        Else
            tabs.GetAll(thisBook.RtId)
        End If
        ' Stops at the first table that contains field "F" + msRtfId. t and f keep those values
        ' after Exit For, and later methods use them.
        For Each t In tabs
            f = t.Fields.item("F" + msRtfId)
            If Not f Is Nothing Then
                Exit For
            End If
        Next
        ' Drives the checkbox column in ItemDataBound and Page_Load, and the last argument of
        ' initDtGrid.
        ViewState("isMultiSel") = f.multiSelList

        ' TabNum counts the cells from the selected one to the end of the field's area. With
        ' row-unit style and r=5, r2=8 it is 4; with column-unit style and c=2, c2=6 it is 5.
        ' Without a matching template area it is 0.
        If mcrd Is Nothing Then
            ViewState("TabNum") = 0
        ElseIf t.style = ESCore.CESEnum_TabStyle.kesOneRowUnit Or (t.style = ESCore.CESEnum_TabStyle.kesOneR1CntLvlDown And f.HeadMark = 1) Then
            ViewState("TabNum") = mcrd.GetAttribute("r2") - r + 1
        ElseIf t.style = ESCore.CESEnum_TabStyle.kesOneColUnit Or (t.style = ESCore.CESEnum_TabStyle.kesOneR1CntLvlDown And f.HeadMark = 2) Then
            ViewState("TabNum") = mcrd.GetAttribute("c2") - c + 1
        Else
            ViewState("TabNum") = 0
        End If
        Dim s_expSpec As String = ""
        ' The spec saved in ExpSpec is passed to every Execute and ExecuteGrp call.
        If Not GetSpecOfList(tabs, s_expSpec) Then Return False
        ViewState("ExpSpec") = s_expSpec
        ViewState("DtId") = np
        ViewState("FldId") = nR
        ' Search rows start at 2, and textBox_Changed raises the count.
        ViewState("SearchNum") = 2
        ViewState("filter") = ""
        Return True
    End Function

    ''' <summary>
    ''' With no standard filter, the list's default spec is used. Otherwise the field's cached
    ''' stdFilterSpec is used, or it is rebuilt through UpdFilterSpec when empty. Subtracting
    ''' vbObjectError turns the COM-style error number into the page's error code.
    ''' </summary>
    Private Function GetSpecOfList(ByRef oTabs As ESCore.ESxlTables, ByRef spec As String) As Boolean
        If Not GetListObj() Then Return False
        If Len(f.StdFilter) = 0 Then
            '没有过滤，加缺省值
            spec = a_oList.expSpec
        Else
            spec = f.stdFilterSpec
            If Len(spec) = 0 Then
                '得到条件表达式并转成特定字符串
                Dim oFld As New ESCore.ESxlField
                oFld.connect(thisConn.m_state)
                spec = oFld.UpdFilterSpec(f.Id, f.StdFilter, thisBook.RtId, a_oList)
                If oFld.errNumber <> 0 Then
                    errWindow.errDebug(Me, oFld.errNumber - vbObjectError, oFld.errDescription)
                    Return False
                End If
            End If

            ' The rule agent is prepared with the book context: report type, user, record, kk,
            ' workflow name and table properties.
            Dim rAgent As New ESCore.ESRuleAgent
            rAgent.connect(thisConn.m_state, thisConn.conn)
            rAgent.initForApply(thisBook.RtId, thisConn.m_state.userId, thisBook.RcId, thisBook.kk, thisBook.wftName, oTabs.TabsProp)
            ' Fixed parameter values are written only when the caller passed "paras".
            If Len(msParas) > 0 Then '过滤条件中有固定参数
                getParasD()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds &lt;d&gt;&lt;t i rn rn1 rn2&gt;&lt;r n nu [x y]&gt;&lt;f i s bt
    ''' v/&gt;...&lt;/r&gt;&lt;/t&gt;&lt;/d&gt; with one t per table and one r per value row, then
    ''' passes it to RcXml2LocalDB.
    ''' </summary>
    Private Sub getParasD()
        Dim i As Integer, isHL As Boolean
        Dim tParas, paras
        Dim tParaF As System.Xml.XmlElement, f As System.Xml.XmlElement, t As System.Xml.XmlElement, d As System.Xml.XmlElement, r As System.Xml.XmlElement, newF As System.Xml.XmlElement
        Dim tN As String, fN As String, paraValue() As Object, paraValues As String
        d = moRcXml.CreateElement("d")
        ' The tpara attribute of the template field lists parameter field ids, matched by position
        ' to msParas. For example, tpara "11,12" with paras "a,b" fills field 11 from "a" and
        ' field 12 from "b".
        tParaF = moTpRoot.SelectSingleNode("ts/t/f[@i='" & msRtfId & "']")
        '拿到该表格区域所有下拉的选择列表TABLE
        If Not tParaF.Attributes.GetNamedItem("tpara") Is Nothing Then
            tParas = tParaF.GetAttribute("tpara")
            If tParas.Trim <> "" Then
                tParas = Split(tParas, ",")
                paras = Split(msParas, ",")
                For i = 0 To UBound(tParas)
                    fN = tParas(i)
                    f = moTpRoot.SelectSingleNode("ts/t/f[@i='" & fN & "']")
                    t = f.ParentNode
                    isHL = (t.GetAttribute("s") = ESCore.CESEnum_TabStyle.kesOneR1CntLvlDown)
                    tN = t.GetAttribute("i")
                    ' Reuses the t element when two parameter fields belong to the same table, so
                    ' their values share rows.
                    r = d.SelectSingleNode("t[@i='" & tN & "']")
                    If r Is Nothing Then
                        r = moRcXml.CreateElement("t")
                        d.AppendChild(r)
                        r.SetAttribute("i", tN)
                        r.SetAttribute("rn", 1)
                        r.SetAttribute("rn1", 1)
                        r.SetAttribute("rn2", 1)
                        t = moRcXml.CreateElement("r")
                        r.AppendChild(t)
                        t.SetAttribute("n", 1)
                        t.SetAttribute("nu", 0)
                        ' Paragraph-style tables also get x=1 and y=1 on the first row.
                        If isHL Then
                            '1个段落1列，只可能有1段1行,因为不是一个段落1行
                            t.SetAttribute("x", 1)
                            t.SetAttribute("y", 1)
                        End If
                    Else
                        t = r.ChildNodes(0)
                    End If
                    If IsArray(paras) Then
                        paraValues = Rules.getTreeParams(CStr(paras(i)), moArrv, Me.r, Me.c)
                    Else
                        paraValues = ""
                    End If
                    ' A colon-separated result becomes several rows. "x:y:z" puts x in the
                    ' existing row 1 and adds rows 2 and 3 when missing, then sets rn to 3. A
                    ' colon at position 0 is not taken as a separator.
                    If paraValues.IndexOf(":") > 0 Then
                        paraValue = paraValues.Split(":")
                        For j As Long = 0 To paraValue.Length - 1 '参数值
                            If j > 0 Then '超过1个值，附加一行
                                If j + 1 > r.ChildNodes.Count Then
                                    '需要增加一行
                                    t = moRcXml.CreateElement("r")
                                    r.AppendChild(t)
                                    t.SetAttribute("n", j + 1)
                                Else
                                    t = r.ChildNodes(j)
                                End If
                            End If
                            newF = moRcXml.CreateElement("f")
                            t.AppendChild(newF)
                            With newF
                                .SetAttribute("i", f.GetAttribute("i"))
                                ' An undefined column data type is written as string, and any
                                ' other type is copied as is.
                                .SetAttribute("s", IIf(f.GetAttribute("s") = ESCore.CESEnum_ColDataType.kesUndefine, ESCore.CESEnum_ColDataType.kesString, f.GetAttribute("s")))
                                .SetAttribute("bt", f.GetAttribute("bt"))
                                .SetAttribute("v", paraValue(j))
                            End With
                        Next
                        r.SetAttribute("rn", paraValue.Length)
                    Else
                        newF = moRcXml.CreateElement("f")
                        t.AppendChild(newF)
                        With newF
                            .SetAttribute("i", f.GetAttribute("i"))
                            .SetAttribute("s", IIf(f.GetAttribute("s") = ESCore.CESEnum_ColDataType.kesUndefine, ESCore.CESEnum_ColDataType.kesString, f.GetAttribute("s")))
                            .SetAttribute("bt", f.GetAttribute("bt"))
                            .SetAttribute("v", paraValues)
                        End With
                    End If
                Next
            End If
        End If
        ' Called even when the template has no tpara, in which case an empty d element is passed.
        localDB.RcXml2LocalDB(d, thisBook.RtId, thisBook.kk, thisConn.conn)
    End Sub

#Region "加载子窗体列表数据"
    ''' <summary>
    ''' Queries one page of the list with the current spec, group filter, search filter and sort,
    ''' then renders it. Paging, sorting, searching and tree selection all funnel through here.
    ''' </summary>
    Private Function setdbgrid(Optional ByVal bFirst As Boolean = False) As Boolean
        If Not GetListObj() Then Return False
        getOrderInfo(ViewState("sort" & dtGrid.ID), sOrdByFld, iOrdBy)
        ' On the first load of a list marked showByFilter the query is skipped, so no rows appear
        ' until a later request.
        If bFirst And a_oList.showByFilter Then
        Else
            Dim pageSize As Integer = txtPageSize.Text, oRs As ESCommon.IRecordset
            Dim iCount As Integer = 0
            ' Execute takes a 1-based page number, so the stored zero-based index is increased by
            ' 1.
            oRs = a_oList.Execute(ViewState("ExpSpec"), pageSize, ViewState("CurrentPageIndex") + 1, ViewState("sGrpFilter"), ViewState("filter"), thisBook.RtId, thisBook.kk, thisConn.conn, sOrdByFld, iOrdBy, iCount)
            If a_oList.errNumber <> 0 Then
                errWindow.errDebug(Me, a_oList.errNumber, a_oList.errDescription)
                Return False
            End If
            ' When Execute reports no count through iCount, the recordset's TotalCount is used for
            ' the record label and the page count.
            If iCount = 0 Then iCount = oRs.TotalCount
            lblRecordNum.Text = iCount
            showGrid(dtGrid, oRs, msHidden)
            ViewState("canSearch") = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies the recordset page into a DataTable whose first column is the select-all checkbox
    ''' column, so each data field sits one column to the right. It then binds the grid and sets
    ''' paging state.
    ''' </summary>
    Private Sub showGrid(ByVal g As System.Web.UI.WebControls.DataGrid, ByRef rs As ESCommon.IRecordset, ByVal hiddenCols As String)
        Dim sHiddenCols As String = "", i As Integer, j As Integer, lTotalSize As Long
        Dim sField As String, ht As colIndex
        Try
            sHiddenCols = ESVbPub.GetHiddenCols(rs, ht, sHiddenCols, , lTotalSize)
            Dim oT As New DataTable
            oT.Columns.Add(New DataColumn("全选"))
            For i = 0 To rs.FieldCount - 1
                sField = rs.get_FieldName(CShort(i))
                oT.Columns.Add(New DataColumn(sField))
                oT.Columns(oT.Columns.Count - 1).AllowDBNull = True
                ' Field type 4 gets a DateTime column so the grid formats it as a date.
                If rs.get_FieldType(i) = 4 Then
                    oT.Columns(oT.Columns.Count - 1).DataType = Type.GetType("System.DateTime")
                End If
            Next
            Dim pageSize As Integer = CInt(txtPageSize.Text)
            ' PageCount is ceil(records / page size) with a minimum of 1. For example, 101 records
            ' at 50 per page gives 3, and 0 records gives 1.
            ViewState("PageCount") = Math.Max(1, Math.Ceiling(CDbl(lblRecordNum.Text) / pageSize))
            If ViewState("CurrentPageIndex") + 1 > ViewState("PageCount") Then
                ViewState("CurrentPageIndex") = ViewState("PageCount") - 1
            End If
            i = 0
            ' Reads every record returned, since Execute already limited the set to one page.
            While Not (rs.EOF Or rs.BOF)
                Dim oRow As DataRow = oT.NewRow
                For j = 0 To rs.FieldCount - 1
                    Dim o As Object = rs.get_Fields(j)
                    oRow(j + 1) = o
                Next

                oT.Rows.Add(oRow)
                rs.moveNext()
                i = i + 1
            End While
            With g
                .HeaderStyle.BackColor = Drawing.Color.FromName(Application("thBgColor"))
                .DataSource = oT
                .PageSize = pageSize
                .DataBind()
                If g.AllowSorting Then publicCls.setGridHeaderText(g, ViewState("sort" & g.ID))
                .Attributes.Add("style", "border:1px;margin-top: 20px;margin-bottom: 10px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;")
            End With
        Catch xmlexc As System.Xml.XmlException
            ' On either error the page falls back to 0 records, one page and index 0 so the pager
            ' still renders consistently.
            errWindow.errDebug(Me, xmlexc.LineNumber, xmlexc.Message)
            lblRecordNum.Text = "0"
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message)
            lblRecordNum.Text = "0"
            ViewState("PageCount") = 1
            ViewState("CurrentPageIndex") = 0
            ShowButton()
            Exit Sub
        End Try
        ShowButton()
        mlNum = lTotalSize
        msdesc = rmFunc(mRm.GetString("S00419"), mlNum.ToString)
        If Not sHiddenCols Is Nothing AndAlso sHiddenCols.Length > 0 Then
            ' Offset 1 skips the added checkbox column when hiding columns.
            ESVbPub.setGridHiddenCols(g, sHiddenCols, 1)
        End If
    End Sub
#End Region

#Region "生成js中的arrV数组"
    ''' <summary>
    ''' Builds the client script: a JSON array with one descriptor per fill target, giving sheet,
    ''' row, column, list column position and current value. It also sets the table-style,
    ''' cell-count and fill-field globals and the initDtGrid call.
    ''' </summary>
    Private Sub makeArrV()
        Dim arrCells As New ArrayList
        Dim iR As Integer = CInt(Request.QueryString("r")) 'r
        Dim iC As Integer = CInt(Request.QueryString("c")) 'c
        Dim sRtfId As String, tR As Integer, tC As Integer
        Dim sFillflds As String = f.ListFill
        Dim sFilArr() As String, i As Integer, j As Integer
        Dim sJs As String
        Dim tF As System.Xml.XmlElement, h As Hashtable
        ' Without a configured fill spec, the first list field flagged isReturnText, or else list
        ' field 1, fills the current field. The spec is written back to f.ListFill.
        If Len(sFillflds) = 0 Then
            For j = 1 To a_oList.CountListFld() '用第一个作关链码列
                If a_oList.ListFld(j).isReturnText = True Then
                    sFillflds = a_oList.ListFld(j).FldId & "->" & f.Id
                    Exit For
                End If
            Next
            If Len(sFillflds) = 0 Then
                sFillflds = a_oList.ListFld(1).FldId & "->" & f.Id
            End If
            f.ListFill = sFillflds
        End If
        ' Maps each list field id to its 1-based position; a duplicate id would make Hashtable.Add
        ' throw.
        Dim hashFld As New Hashtable
        For i = 1 To a_oList.CountListFld()
            With a_oList.ListFld(i)
                hashFld.Add(.FldId.ToString, i)
            End With
        Next
        ' Each entry is "listFieldId->targetFieldId". For example, "3->15,4->16" fills field 15
        ' from the column position of list field 3.
        sFilArr = Split(sFillflds, ",")
        Dim oneFld As String
        For i = 0 To UBound(sFilArr)
            sRtfId = Split(sFilArr(i), "->")(0)
            oneFld = Split(sFilArr(i), "->")(1)
            Call inc.pubfunc.f_appItemToList(oneFld, msFillFlds)
            If isAddReport Then
                ' The target cell starts at the field's template r1/c1. Row-unit styles then take
                ' the clicked row and column-unit styles the clicked column. For example, r1=2,
                ' c1=7, clicked r=10 in row-unit style gives cell (10,7).
                tF = moTpRoot.SelectSingleNode("ts/t/f[@i=" & oneFld & "]")
                If tF Is Nothing Then Continue For
                tR = CInt(tF.GetAttribute("r1"))
                tC = CInt(tF.GetAttribute("c1"))
                Select Case t.style
                    Case ESCore.CESEnum_TabStyle.kesOneRowUnit
                        tR = iR
                    Case ESCore.CESEnum_TabStyle.kesOneColUnit
                        tC = iC
                    Case ESCore.CESEnum_TabStyle.kesOneR1CntLvlDown
                        If f.HeadMark = 1 Then
                            '1行多单元
                            tR = iR
                        ElseIf f.HeadMark = 2 Then
                            '1列多单元
                            tC = iC
                        Else
                            '此时表示设置在最末一级，那么寻找返回列号
                            tR = iR : tC = iC
                        End If
                End Select
            End If
            '以下从母table中寻找rtf列的坐标
            '再从子table中寻找关链码列和要填入的列的坐标
            h = New Hashtable
            ' The sheet index is zero-based.
            h.Add("t", f.SheetId - 1)
            h.Add("r", tR)
            h.Add("c", tC)
            h.Add("v", hashFld(sRtfId.ToString))
            h.Add("txt", "")
            If isAddReport Then
                ' The current value of the target cell is read from the book's cell array, by
                ' sheet, row and column.
                h.Add("val", thisBookData.ArrV(f.SheetId - 1)(tR)(tC).item("v")) '触发控件的值
            End If
            h.Add("rtfid", oneFld.ToString)
            arrCells.Add(h)
        Next
        ' The style code sent to the client is the table style minus 1. Paragraph-style tables
        ' instead send 1 for HeadMark 0, or the HeadMark itself.
        If t.style <> ESCore.CESEnum_TabStyle.kesOneR1CntLvlDown Then
            j = CInt(t.style) - 1
        Else
            If f.HeadMark = 0 Then '段落的首行
                j = 1
            Else
                j = CInt(f.HeadMark)
            End If
        End If
        sJs = "var moArrV=eval(""" & toJson(arrCells, True) & """);"

        sJs &= "var miTabStyle=" & j & ";var miTabNum="
        sJs &= ViewState("TabNum") & ";"
        sJs &= "var fillFlds=""" & msFillFlds & """;"
        sJs &= "initDtGrid('dtGrid'," & j & "," & ViewState("isMultiSel").ToString.ToLower & ");"
        ' Kept in ViewState so Page_Load can register the same script on postbacks.
        ViewState("arrV") = sJs
        h = Nothing

        arrCells = Nothing
        tF = Nothing
    End Sub

#End Region

#Region "设置下拉搜索控件"
    Private Sub addSearch(ByVal iNum As Integer, Optional ByVal iStart As Integer = 0) '增加下拉控件

    End Sub

    '设置下拉搜索选项dll
    Private Function setSearchDll() As Boolean
        ' Keys combine a type prefix, the field id and the base type. Base type 2 gets "s", for
        ' example FldId 7 gives "s7_2", and other base types get "i". setOpDll reads the "s"
        ' prefix.
        Dim i As Integer, iC As Integer, knd As Integer, oHash As New Hashtable
        If Not GetListObj() Then Return False
        For i = 1 To a_oList.CountListFld
            With a_oList.ListFld(i)
                If .BaseType = 2 Then
                    oHash.Add("s" & .FldId & "_" & CInt(.BaseType), .FldName)
                Else
                    oHash.Add("i" & .FldId & "_" & CInt(.BaseType), .FldName)
                End If
            End With
        Next
        iC = moSName.Count
        knd = ViewState("SearchNum")
        oHash = Nothing
    End Function

    '设置操作符下拉列表框
    Private Sub setOpDll(ByVal iIndex As Integer)
        ' Fields whose selected value starts with "s" get only the S00073 empty test and "=";
        ' other fields get the numeric comparisons.
        Dim arrOP As New ArrayList
        If moSName(iIndex).SelectedItem.Value.StartsWith("s") Then
            arrOP.Add(mRm.GetString("S00073")) '为空时
            arrOP.Add("=")
        Else
            arrOP.Add("=")
            arrOP.Add(">")
            arrOP.Add(">=")
            arrOP.Add("<")
            arrOP.Add("<=")
        End If
        moSOp(iIndex).DataSource = arrOP
        moSOp(iIndex).DataBind()
        arrOP = Nothing
    End Sub

    Protected Sub dropDownList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Characters from the 11th onward of the sender's ID are used as the search row index, so
        ' IDs must share a 10-character prefix.
        Dim idx As Object = Mid(CType(sender, DropDownList).ID, 11)
        setOpDll(idx)
    End Sub

    '对任意一个文本框的改变，空文本少于两个时显示添加下一行
    Protected Sub textBox_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Counts empty value boxes and adds a search row while two or fewer are empty. For
        ' example, three rows with one empty raise SearchNum by 1.
        Dim iC As Integer, i As Integer, iNullC As Integer
        iNullC = 0
        iC = moSName.Count
        For i = 0 To iC - 1
            If moSValue(i).Text = "" Then
                iNullC = iNullC + 1
            End If
        Next
        If iNullC <= 2 Then
            ViewState("SearchNum") += 1
        End If
    End Sub
#End Region

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    End Sub

    ''' <summary>
    ''' Formats each bound row. Column 0 is hidden unless multi-select is on; with multi-select the
    ''' header gets a select-all box with id chkAll and each data row gets its own box.
    ''' </summary>
    Private Sub dtGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dtGrid.ItemDataBound
        If Not ViewState("isMultiSel") Then
            e.Item.Cells(0).Attributes.Item("style") = "display:none;"
        Else '如果是多选的，需要有第一列
            If e.Item.ItemIndex = -1 Then
                e.Item.Cells(0).Controls.Clear()
                e.Item.Cells(0).Controls.Add(New System.Web.UI.LiteralControl("<input type='checkbox' id='chkAll'/>&nbsp;全选"))

            ElseIf e.Item.ItemIndex >= 0 Then
                e.Item.Cells(0).Controls.Add(New System.Web.UI.LiteralControl("<input type='checkbox' onclick='this.checked=!this.checked'/>"))
                e.Item.Cells(0).Attributes.Item("style") = " text-align:center; width:50px;"
            End If
        End If
        ' A leading space keeps white-space:pre so it is not collapsed. Cells whose value is null
        ' or empty get an empty v attribute; cell i matches DataItem(i) because the DataTable and
        ' the grid share the same column order.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            For i As Integer = 0 To e.Item.Cells.Count - 1
                Dim k As String = e.Item.Cells(i).Text
                If Len(k) > 0 Then '前面有空格保留空格
                    If Left(k, 1) = " " Then e.Item.Cells(i).Attributes.Item("style") = "white-space:pre;"
                End If
                If Not IsDBNull(e.Item.DataItem(i)) Then
                    If e.Item.DataItem(i).ToString() <> "" Then Continue For
                End If
                e.Item.Cells(i).Attributes.Add("v", "")
            Next
        End If

        If msHidden <> "" Then
            Dim sCols() As String = msHidden.Split("|"), nstart As Integer
            nstart = CInt(sCols(0))
            For i As Integer = 1 To sCols.Length - 1
                Dim c As Integer = sCols(i) + nstart
                e.Item.Cells(c).Attributes.Item("style") = "display:none;"
            Next
        End If
    End Sub

#Region "获取实体"

    ''' <summary>
    ''' Loads the list definition named by ViewState("name") once per request. Later calls reuse the
    ''' cached object.
    ''' </summary>
    Private Function GetListObj() As Boolean
        If a_oList Is Nothing Then
            a_oList = New ESCore.ESStdList
            a_oList.conn(thisConn.m_state)
            If Not a_oList.GetOne(2, ViewState("name")) Then
                errWindow.errDebug(Me, a_oList.errNumber - vbObjectError, a_oList.errDescription)
                Return False
            End If
        End If
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Non-numeric page sizes become 2000 and sizes below 16 become 16, then the current page is
    ''' requeried.
    ''' </summary>
    Private Sub txtPageSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPageSize.TextChanged
        If Not IsNumeric(txtPageSize.Text) Then txtPageSize.Text = 2000
        If txtPageSize.Text < 16 Then txtPageSize.Text = 16
        setdbgrid()
    End Sub

#Region "List Tree"
    ''' <summary>
    ''' Builds the grouping tree from ExecuteGrp rows. Each group column adds a path level under the
    ''' S00107 root, and the tree is then rendered recursively.
    ''' </summary>
    Private Sub BuildTree()
        Dim sGrouping As String, r As Integer, cc As Integer
        Dim oRootNode As New TreeNode
        Dim oHash As New Hashtable
        Dim rs As New ESCommon.IRecordset
        ' Lists without grouping hide the tree's cells.
        If Not a_oList.hasGrp Then
            tdSearch.Visible = False
            tdImg.Visible = False
        Else
            rs = a_oList.ExecuteGrp(ViewState("ExpSpec"), , , , thisBook.RtId, thisBook.kk, thisConn.conn)
            If a_oList.errNumber <> 0 Then
                errWindow.errDebug(Me, a_oList.errNumber - vbObjectError, a_oList.errDescription)
                Exit Sub
            End If
            If a_oList.CountListFld() = 0 Or rs.RowCount = 0 Then
                tv.Nodes.Add(New TreeNode(mRm.GetString("S00107"), mRm.GetString("S00107")))
            Else
                ' m_sFld collects the 1-based positions of the grouping fields, for example "2,5",
                ' and sGrouping collects their display names.
                For r = 1 To a_oList.CountListFld '构建m_sFields（分组方式）
                    If a_oList.ListFld(r).isGrp Then
                        ViewState("m_sFld") = IIf(ViewState("m_sFld") = "", r.ToString, ViewState("m_sFld") & "," & r.ToString)
                        sGrouping = IIf(sGrouping = "", a_oList.ListFld(r).dispName, sGrouping & "," & a_oList.ListFld(r).dispName)
                    End If
                Next
                If sGrouping = "" Then Exit Sub '未设置分组方式

                ' Builds the path keys. With root "R" and row values "A" and "B", the keys are
                ' "R\A" (parent "R") and "R\A\B" (parent "R\A"). An empty value is replaced by its
                ' column index.
                For r = 0 To rs.RowCount - 1
                    Dim s1 As String = mRm.GetString("S00107"), s2 As String = mRm.GetString("S00107")
                    For cc = 0 To rs.FieldCount - 1
                        If InStr("," & sGrouping & ",", "," & rs.get_FieldName(CShort(cc)) & ",") > 0 Then '是分组列
                            If rs.get_RowFields(r, cc).ToString = "" Then
                                s1 = s1 & "\" & cc
                            Else
                                s1 = s1 & "\" & rs.get_RowFields(r, cc).ToString
                            End If
                            BuildData(oHash, s1, s2, rs.get_RowFields(r, cc))
                            s2 = s1
                        End If
                    Next
                Next
                showTree(tv.Nodes, oHash, mRm.GetString("S00107"))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Records a child key under its parent key. When both keys already exist nothing is changed,
    ''' so repeated rows add no duplicate children.
    ''' </summary>
    Private Sub BuildData(ByRef oHash As Hashtable, ByVal sKey As String, ByVal sFKey As String, ByVal sText As String)
        Dim oC As New nodeValue, f As New nodeValue, b As Boolean = True, bP As Boolean = True
        If Not oHash.ContainsKey(sKey) Then oHash.Add(sKey, Nothing) : b = False
        If Not oHash.ContainsKey(sFKey) Then oHash.Add(sFKey, Nothing) : bP = False
        If b And bP Then Exit Sub
        oC = oHash(sKey)
        With oC
            .parent = sFKey
            .text = sText
        End With
        f = oHash(sFKey)
        With f
            If .children Is Nothing Then ReDim .children(0) Else ReDim Preserve .children(UBound(.children) + 1)
            .children(UBound(.children)) = sKey
        End With
        oHash(sKey) = oC
        oHash(sFKey) = f
    End Sub

    ''' <summary>
    ''' Adds the node for oRootKey, then recurses through its children depth-first. Node Value holds
    ''' the path key, and every node but the root starts collapsed.
    ''' </summary>
    Public Sub showTree(ByVal nodes As TreeNodeCollection, ByRef oNodes As Hashtable, ByVal oRootKey As String)
        If Not oNodes.ContainsKey(oRootKey) Then Exit Sub
        Dim oNode As New TreeNode, oC As nodeValue, c As String
        oC = oNodes(oRootKey)
        If oRootKey <> mRm.GetString("S00107") Then
            oNode.Expanded = False
        End If
        oNode.Text = oC.text
        oNode.Value = oRootKey
        nodes.Add(oNode)
        If Not oC.children Is Nothing Then
            For Each c In oC.children
                showTree(oNode.ChildNodes, oNodes, c)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the session filter into ViewState so later paging and sorting reuse it, then
    ''' requeries.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        ViewState("filter") = Session("filter")
        setdbgrid()
    End Sub

    ''' <summary>
    ''' Turns the selected tree node into a conds XML filter. It walks up from the node, pairing
    ''' each node's text with the grouping field at that depth. For example, with m_sFld "2,5" and
    ''' value "R\A\B", it adds field 5 = "B", then field 2 = "A". Selecting the root clears the
    ''' group filter.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tv.SelectedNodeChanged
        Dim xml As New System.Xml.XmlDocument, cnd As System.Xml.XmlElement, oConds As System.Xml.XmlElement
        Dim s() As String, k As String(), sNode As New TreeNode, mk As Integer
        If Not GetListObj() Then Exit Sub
        oConds = xml.CreateElement("conds")
        s = Split(ViewState("m_sFld"), ",")
        sNode = tv.SelectedNode
        k = Split(sNode.Value, "\")
        mk = UBound(k) - 1
        If ViewState("m_sFld") <> "" And mk > -1 Then
            Do While sNode.Text <> mRm.GetString("S00470")
                If mk = -1 Then Exit Do
                cnd = xml.CreateElement("cond")
                With cnd
                    .SetAttribute("f", a_oList.ListFld(CLng(s(mk))).RealName)
                    .SetAttribute("op", "=")
                    .SetAttribute("v", sNode.Text)
                End With
                oConds.AppendChild(cnd)
                sNode = sNode.Parent
                mk = mk - 1
            Loop

        End If
        If oConds.ChildNodes.Count > 0 Then ViewState("sGrpFilter") = oConds.OuterXml Else ViewState("sGrpFilter") = ""

        setdbgrid()
    End Sub
#End Region

End Class
