Imports ESWeb10.PubWeb
Imports ESWeb10.PubWeb.Main
Imports ESWeb10.PubWeb.ExcelView
Imports ESWeb10.PubWeb.cell
Imports ESWeb10.PubWeb.TmpOperation
Imports System.Configuration
Imports System.text
Imports System.Xml
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO
Imports System.Threading

''' <summary>
''' Page that renders a workbook, stored as XML inside a BaseBook, as ASP.NET controls plus client
''' script. On the first request it builds the book from the query string and session. On postbacks
''' it reloads the book from the session, using the key that the last PreRender left in ViewState.
''' Page_PreRender then renders every request and writes the book back to the session. Because of
''' this, every mutation made during Load, the button handlers or PreRender itself must happen
''' before SaveBookToSession to survive to the next postback.
''' </summary>
Public Class Main1
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Wrapper created anew on each request by ESBook_new or ESBook_load. Its menu dictionaries
    ''' (maMenus, maRuleMenus) are filled during the request and emitted as client script in
    ''' PreRender.
    ''' </summary>
    Dim m_oBook As WebBook
    ''' <summary>
    ''' Book data returned by NewBook or loadFromSession. Almost every rendering method reads its
    ''' XML roots and BookProp, so it must be set before PreRender unless mbEnd is True.
    ''' </summary>
    Public moBaseBook As BaseBook
    ''' <summary>
    ''' Set when the session is missing or book creation fails. PreRender then only tells the client
    ''' that the page failed to load and skips all rendering, because moBaseBook may not exist.
    ''' </summary>
    Dim mbEnd As Boolean = False
    ''' <summary>
    ''' Set by ESBook_load. Page_Load runs before the button ServerClick events, so insertRow checks
    ''' this flag to avoid reloading a book that Page_Load already restored.
    ''' </summary>
    Dim mbLoadedBook As Boolean = False
    Dim msFontName As String = ""
    Dim msFontSize As String = "10"
    Const cstMainTableClassName As String = "SimpleResultTable"
    Const cstHeadClassName As String = "SimpleResultTableHead"
    Const cstHeaderHeight = "22px"
    Const cstHeaderWidth = "38px"
    ''' <summary>
    ''' Upper bound on grid rows rendered in one response. 0 means no bound (see
    ''' createWindow_fillTable). mlLoadingRows is only passed to the client as
    ''' ES.ActiveBook.LoadingRows.
    ''' </summary>
    Dim mlLoadingMaxRows As Long
    Dim mlLoadingRows As Long
    Protected WithEvents btnInsertRow As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnInsertCol As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnDelRow As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents btnDelCol As System.Web.UI.HtmlControls.HtmlButton
    Protected WithEvents trEditorBar As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents divAppToolBar As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents PanelTotal As System.Web.UI.WebControls.Panel
    Protected WithEvents trSheetsPos As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents trSheets As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents GridRules As System.Web.UI.WebControls.DataGrid
    Protected WithEvents divRules As System.Web.UI.WebControls.Panel
    Protected WithEvents txtCurSheet As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents txtCurBtn As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidCurR As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidCurC As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidNumIns As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidNumDel As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidInputVars As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidInputs As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidSelRules As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidCssFile1 As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidCssFile As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidClickedBtnSave As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Runs in Init so both row settings are in place before Page_Load and before
    ''' createWindow_fillTable reads them in PreRender.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        mlLoadingMaxRows = GetSettings("LoadingMaxRows", 0)
        '当新打开excel大于该行数时，先加载这些行数所生成的所有td，然后再提交内容（扩大行列后提交）
        'LoadingMaxRows = 0表示临界行为 excel的所有行数 ,再大的就先加载2000行上来
        'mlLoadingRows:表示第一次加载的行数
        mlLoadingRows = GetSettings("LoadingRows", 500)
        ' A configured value of zero or less falls back to 500, so the client always receives a
        ' positive LoadingRows.
        If mlLoadingRows <= 0 Then mlLoadingRows = 500

    End Sub

    ''' <summary>
    ''' Either creates the book (first request) or restores it (postback), then rebinds the rule
    ''' grid. The rule grid is rebound on every request because m_oBook is new each time and its
    ''' rule menu entries must be re-added.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The page stops only when both "conn" and "notice" are absent from the session. Either
        ' one alone lets loading continue.
        If Me.Session.Item("conn") Is Nothing And Me.Session("notice") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            errWindow.innerScript(Me, "openError();", "JavaScript", "error", False, 1)
            mbEnd = True
            Exit Sub
        End If
        If Not Me.IsPostBack Then
            If Not mRm Is Nothing Then Me.Page.DataBind()
            ' Assigning the enum stores its numeric form, so the hidden field starts as "0" on the
            ' first request.
            hidClickedBtnSave.Value = clickedBtnSave.notClicked
            ' When ESBook_new fails, it has already reported the error through errDebug. This
            ' branch only opens the client error window and sets mbEnd so PreRender skips
            ' rendering.
            If Not ESBook_new() Then
                errWindow.innerScript(Me, "openError();", "JavaScript", "error", False, 1)
                mbEnd = True
                Exit Sub
            End If
            '把输入变量名放在隐藏域txtInputVars里。
            If moBaseBook.moRulesInputsRoot.GetElementsByTagName("InputVar").Count > 0 Then
                ' The whole inputs root is sent only when at least one InputVar element exists.
                ' Otherwise the hidden field stays empty.
                hidInputVars.Value = moBaseBook.moRulesInputsRoot.OuterXml
                '要转义
                hidInputVars.Value = Replace(Replace(hidInputVars.Value, "<", "&lt;"), ">", "&gt;")
            End If
            ' The style sheet is generated only on the first request. On postbacks, hidCssFile1
            ' keeps the file name through the form post, and PreRender links it again.
            createCssFile()
        Else
            If Not mbLoadedBook Then
                ' Restores the book saved by the previous PreRender, keyed by
                ' ViewState("thisBookKey").
                ESBook_load()
            End If
        End If
        bindAppRulesGrid()
    End Sub

    ''' <summary>
    ''' Builds all output in a fixed order. createWindow makes the Panel&lt;n&gt;/Grid&lt;n&gt;
    ''' controls that createWindow_fillTables looks up by ID. forClient_makeCellMap then reads the
    ''' filled grid cells. Only after getErrorFormula and fillTable have changed the book is it
    ''' saved to the session.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim script As String = ""
        ' With mbEnd set, only the error flag is sent. The book is neither rendered nor saved, so
        ' the next postback has nothing new to load.
        If mbEnd Then
            script = script & "ES.ActiveBook.pageLoadError = true ;" & vbCrLf
            errWindow.innerScript(Me, script, "JavaScript", "activebook", False, 0)
            Exit Sub
        End If

        ' hidCssFile carries the book key kk, while the generated style sheet name lives in
        ' hidCssFile1.
        hidCssFile.Value = moBaseBook.BookProp.kk
        '处理 menu
        dealMenu()
        Dim iSetPrintProp As Integer
        ' iSetPrintProp is 1 only on the first request and only when a template root exists. The
        ' next test uses bitwise And with a Boolean: 1 And True (-1) gives 1, which is non-zero,
        ' so print properties are sent; 0 And True gives 0, so they are not.
        If Not (Me.IsPostBack) AndAlso moBaseBook.moTpRoot IsNot Nothing Then iSetPrintProp = 1
        If iSetPrintProp And moBaseBook.msPrintProp.Length > 0 Then
            '设置打印参数
            '先保存到session
            '再发送到客户端
            setPrintProp(Me, moBaseBook.msPrintProp)
        End If

        ' Copy blocking is applied only when the book is both marked ForbidCopy and read-only. An
        ' editable book ignores the noCopy setting.
        If moBaseBook.BookProp.ForbidCopy And moBaseBook.BookProp.IsReadOnly Then
            forbidCopy()
        End If
        '取得错误公式
        getErrorFormula()
        '制作监测区域内容变化的数组
        moBaseBook.MakeArrv_PreRender()
        '根据样式表，输出控件
        createWindow()
        '填充表格(输出spans)
        createWindow_fillTables()
        '制作图表
        If moBaseBook.moChartsRoot IsNot Nothing Then
            ' Chart objects are set up from the charts root and then filled with the same ArrV
            ' values used for the grid, so they reflect the current cell contents.
            chartCLs.setChartsObj(Me, moBaseBook.moChartsRoot, moBaseBook.moBkRoot, Nothing)
            chartCLs.setCharts(moBaseBook.moChartsRoot, moBaseBook.ArrV)
        End If
        'formular / setformat  / setnumfmt 三个函数可以根据cellMap数据
        If Not moBaseBook.BookProp.IsReadOnly Then forClient_makeCellMap()
        '将cache的状态放入client的cache
        If Not moBaseBook.BookProp.IsReadOnly Then forClient_createClientCache()
        '将WorkBook对像写入session
        SaveBookToSession(Me, moBaseBook)
        '向客户端写入数据
        ViewState.Add("thisBookKey", moBaseBook.BookProp.kk)

        '设置 excel 的一些属性
        forClient_setActiveBookAtt()
        '调用函数
        Dim str As String
        str = "<SCRIPT LANGUAGE=javascript>"
        ' The argument is the number of sheet panels. createWindow adds one panel per sheet node,
        ' hidden ones included, and none when the template root is missing.
        str = str & " WorkBook_init(" & PanelTotal.Controls.Count & ");"
        str = str & "</SCRIPT>"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "test", str)

        str = "<SCRIPT LANGUAGE=javascript>"
        ' Links the style sheet written by createCssFile under ../tmpStyles. The file name goes
        ' through toJsString because it is placed inside a double-quoted script literal.
        str = str & " document.createStyleSheet(""../tmpStyles/" & toJsString(hidCssFile1.Value) & """); "
        str = str & "</SCRIPT>"
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "css", str)

        '动态链接菜单
        If m_oBook.maMenus.Count > 0 Then
            str = "<SCRIPT LANGUAGE=javascript>"
            ' thisRuleMenu comes from maRuleMenus, which bindAppRulesGrid filled during Page_Load
            ' with one btnRule<n> entry per automatic rule.
            str = str & "var thisMenu=eval(""(" & toJson(m_oBook.maMenus, True) & ")""); var thisRuleMenu=eval(""(" & toJson(m_oBook.maRuleMenus, True) & ")"");"
            ' Books opened with flag Q send an empty record id to the client. All other flags send
            ' RcId.
            If moBaseBook.BookProp.Flag = "Q" Then
                str = str & "var sRcid_main = '';"
            Else
                str = str & "var sRcid_main = '" & toJsString(moBaseBook.BookProp.RcId) & "';"
            End If

            str = str & "var sFormFlag = '" & toJsString(moBaseBook.BookProp.Flag) & "';"
            str = str & "var sKK = '" & toJsString(moBaseBook.BookProp.kk) & "';"
            str = str & "var sRtid_main = '" & toJsString(moBaseBook.BookProp.RtId) & "';"
            str = str & "var sExportExcelTitle = '" & mRm.GetString("S00363") & "';"
            str = str & " var isDisableExcelExport;"
            '新建的excel，未保存时，不可以导出excel，
            '文件<-现有流程<-工作流<-新建: excel,excel模板都不可以导出
            'isNew :表示是新建工作流 excel的标记变量；是rcId=null
            If Request.QueryString("isNew") = "1" And Request.QueryString("rcId") Is Nothing Then
                str = str & " isDisableExcelExport=true;"
            End If
            str = str & "</SCRIPT>"
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "menu", str)
        End If

    End Sub


    ''' <summary>
    ''' One handler for all four buttons. The sender's id chooses rows or columns and insert (+1) or
    ''' delete (-1). For example, btnDelCol with hidCurC=5 and hidNumDel=2 gives insertAt "c", c=5,
    ''' insertBy -1 and count 2, so canDelRC checks columns 5..6 before delRC runs. sender is
    ''' Object, so .id is resolved late-bound at run time.
    ''' </summary>
    Private Sub insertRow(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsertRow.ServerClick, btnInsertCol.ServerClick, btnDelRow.ServerClick, btnDelCol.ServerClick
        ' Unlike Page_Load, only "conn" is accepted here. The "notice" session entry does not
        ' allow editing.
        If Me.Session.Item("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            mbEnd = True
            Exit Sub
        End If
        If Not mbLoadedBook Then
            ESBook_load()
        End If
        Dim insertAt As String
        insertAt = ""
        Dim insertBy As Integer = 1
        Dim c As Long

        If sender.id = "btnInsertRow" Or sender.id = "btnDelRow" Then '在表格的左侧菜单中选择
            insertAt = "r"
            c = CType(hidCurR.Value, Long)
            insertBy = IIf(sender.id = "btnInsertRow", 1, -1)
        Else
            insertAt = "c"
            c = CType(hidCurC.Value, Long)
            insertBy = IIf(sender.id = "btnInsertCol", 1, -1)
        End If

        Dim iNumOfIns As Long
        '获取插入行数
        If sender.id.ToString.IndexOf("Insert") >= 0 Then
            iNumOfIns = CType(hidNumIns.Value, Long)
        ElseIf sender.id.ToString.IndexOf("Del") >= 0 Then
            iNumOfIns = CType(hidNumDel.Value, Long)
        End If
        ' Deletions are validated first. When canDelRC refuses, the message is shown and the book
        ' is left unchanged.
        If insertBy = -1 Then
            '删除行列
            '比如A列无名称，不可删除
            Dim errMsg As String = String.Empty
            If Not canDelRC(insertAt, c, iNumOfIns, errMsg) Then
                errWindow.errDebug(Me, 358, errMsg, True)
                Exit Sub
            End If
        End If
        Dim oCell As XmlElement
        Dim oTmpNode As XmlElement

        If insertBy = 1 Then
            Dim oTtRoot As XmlElement = moBaseBook.moTsNode
            ' Finds the f element whose rectangle contains the current cell on the current sheet.
            ' txtCurSheet holds a 0-based index while @sh is 1-based; the late-bound "+ 1" adds
            ' numerically. For example, sheet "0", row 4, col 2 yields t/f[@sh='1' and @r1<=4 and
            ' 4<=@r2 and @c1<=2 and 2<=@c2 ].
            oCell = oTtRoot.SelectSingleNode("t/f[@sh='" & txtCurSheet.Value + 1 & "' and @r1<=" & CLng(hidCurR.Value) & " and " & CLng(hidCurR.Value) & "<=@r2 and @c1<=" & CLng(hidCurC.Value) & " and " & CLng(hidCurC.Value) & "<=@c2 ]")
            ' If the current cell lies in no expandable region, the insert is silently ignored.
            If oCell Is Nothing Then Exit Sub
            oTmpNode = oCell.ParentNode
            If insertAt Is Nothing OrElse insertAt.Length = 0 Then
                insertAt = "r"
                If CDbl(oTmpNode.GetAttribute("s")) = esTabStyle.ExpandHorizontal Then
                    insertAt = "c"
                ElseIf CDbl(oTmpNode.GetAttribute("s")) = esTabStyle.ExpandBoth AndAlso oCell.GetAttribute("hm") = "2" Then
                    insertAt = "c"
                End If
            End If
            ' When c lies strictly between the region's first and last row (or column), it is
            ' moved back by one before expanding. For a region spanning rows 3..8, c=5 becomes 4,
            ' while c=3 or c=8 stays as is. The string attributes are converted to numbers for the
            ' comparison.
            If c > oCell.GetAttribute(insertAt & "1") AndAlso c < oCell.GetAttribute(insertAt & "2") Then
                c = c - 1
            End If
            ' The parent t element, not the matched f, is passed as the region to expand.
            moBaseBook.expandForm(insertAt, iNumOfIns, c, oTmpNode, True, False)
        Else
            '删除行列
            moBaseBook.delRC(insertAt, iNumOfIns, c, Nothing, CInt(txtCurSheet.Value), CInt(hidCurR.Value), CInt(hidCurC.Value))
        End If
    End Sub

    ''' <summary>
    ''' 是否可以插入 以及行或列删除
    ''' </summary>
    Private Function canDelRC(ByVal insertAt As String, ByVal baseRC As Long, ByVal delNum As Long, ByRef errMsg As String) As Boolean
        Dim rcs1 As Long = baseRC '选定的第一行或列
        Dim rcs2 As Long = baseRC + delNum - 1 '选定的最后行或列
        Dim sbtmp As String = "t[@sh=" & txtCurSheet.Value + 1 & " and @s=" & IIf(insertAt = "r", esTabStyle.ExpandHorizontal, esTabStyle.ExpandVertical) & " and " & _
            "(" & _
            "(@" & insertAt & "1<=" & rcs1 & " and " & rcs1 & "<=@" & insertAt & "2) or " & _
            "(@" & insertAt & "1<=" & rcs2 & " and " & rcs2 & "<=@" & insertAt & "2)" & _
            ")" & _
            " ]"
        Dim oDyn As XmlElement '动态区域t
        oDyn = moBaseBook.moTsNode.SelectSingleNode(sbtmp)
        If oDyn IsNot Nothing Then
            If insertAt = "r" Then
                errMsg = publicCls.rmFunc(mRm.GetString("S00505"), New String() {oDyn.GetAttribute("n")})
            Else
                errMsg = publicCls.rmFunc(mRm.GetString("S00506"), New String() {oDyn.GetAttribute("n")})
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Creates the WebBook, fills a BookProp from the request, and asks NewBook to build the book,
    ''' passing along three session carry-over values. The result is True unless NewBook sets
    ''' errNumber, in which case the error is shown and the book is checked back in.
    ''' </summary>
    Private Function ESBook_new() As Boolean
        '创建 book对像
        m_oBook = New WebBook(thisConn, thisConn.conn)
        '设置 bookprop 对像
        Dim myBookProp As New BookProp(True, "", "", "")

        SetBookPropFmRequest_(myBookProp)

        ESBook_new = True
        moBaseBook = m_oBook.NewBook(myBookProp, 0, Session("lastRepref"), Session("lastKK"), Session("TransPara"))
        If m_oBook.errNumber <> 0 Then
            ESBook_new = False
            errWindow.errDebug(Me, CStr(m_oBook.errNumber), m_oBook.errDesc, True)
            checkInBook(thisConn, myBookProp, True)
        End If

        ' The carry-over entries are cleared whether or not creation succeeded, so they are used
        ' for one new book only. lastKK is additionally checked in before it is dropped.
        If Not Session("lastRepref") Is Nothing Then
            Session("lastRepref") = Nothing
        End If
        If Not Session("lastKK") Is Nothing Then
            Call checkInAtLeave(Me, Session("lastKK"), True, True)
            Session("lastKK") = Nothing
        End If
        If Not Session("TransPara") Is Nothing Then
            Session("TransPara") = Nothing
        End If
    End Function

    ''' <summary>
    ''' Maps query string values onto the BookProp. Para keeps the raw query string, which
    ''' forClient_setActiveBookAtt later rewrites into the save URL.
    ''' </summary>
    Private Sub SetBookPropFmRequest_(ByRef book As BookProp)
        book.RtId = IIf(Request.QueryString("repref") Is Nothing, "", Request.QueryString("repref"))
        book.RcId = IIf(Request.QueryString("rcId") Is Nothing, "", Request.QueryString("rcId"))
        book.WiId = IIf(Request.QueryString("wiId") Is Nothing, "", Request.QueryString("wiId"))
        book.Flag = Request.QueryString("flag")
        book.Para = Request.ServerVariables("QUERY_STRING")
        book.AepUrl = IIf(Request.QueryString("aepUrl") Is Nothing, "", Request.QueryString("aepUrl"))
        ' IsLink becomes True whenever an isLink key is present, whatever its value; isLink=0
        ' still counts as a link.
        book.IsLink = IIf(Request.QueryString("isLink") Is Nothing, False, True)
        If book.IsLink Then
            book.hasTransData = False
            If Request.QueryString("hasTransData") IsNot Nothing AndAlso Request.QueryString("hasTransData") = "1" Then
                book.hasTransData = True
            End If
        End If

        ' Read-only is decided in this order. A non-link request with a "dowi" session entry is
        ' editable. Then a non-empty wiId forces read-only, flag R means read-only, flag Q means
        ' editable, isReadOnly=1 means read-only and any other number means editable. Without any
        ' of these, the book is read-only. For example, ?flag=Q&wiId=7 is read-only because wiId
        ' is tested first.
        If Not book.IsLink And Session("dowi") IsNot Nothing Then
            book.IsReadOnly = False
        ElseIf book.WiId <> "" Then
            book.IsReadOnly = True
        ElseIf Not book.Flag Is Nothing AndAlso book.Flag = "R" Then
            book.IsReadOnly = True
        ElseIf Not book.Flag Is Nothing AndAlso book.Flag = "Q" Then
            book.IsReadOnly = False
        ElseIf Not Request.QueryString("isReadOnly") Is Nothing Then
            book.IsReadOnly = CDbl(Request.QueryString("isReadOnly")) = 1
        Else
            book.IsReadOnly = True
        End If

        ' Any non-zero noCopy setting turns ForbidCopy on. tipDelay defaults to 5000 and is passed
        ' unchanged to the client.
        book.ForbidCopy = GetSettings("noCopy", 0) <> 0
        book.TipDelay = GetSettings("tipDelay", 5000)
    End Sub

    ''' <summary>
    ''' Runs in PreRender, after bindAppRulesGrid has bound GridRules during Load. For query-only
    ''' books, every rule checkbox is ticked and the ids are joined: ids 3 and 7 build ",3,7", and
    ''' Mid(sId, 2) stores "3,7".
    ''' </summary>
    Private Sub dealMenu()
        m_oBook.dealMenu(moBaseBook.BookProp)
        Dim bGetAcl As Boolean
        Dim bCanWrite As Boolean
        If moBaseBook.BookProp.QryOnly Then
            If GridRules.Items.Count > 0 Then
                Dim sId As String = ""
                For Each dgi As DataGridItem In GridRules.Items
                    If Not dgi.FindControl("C") Is Nothing Then
                        CType(dgi.FindControl("C"), HtmlInputCheckBox).Checked = True
                        sId = sId & "," & CType(dgi.FindControl("hidId"), HtmlInputHidden).Value
                    End If
                Next
                hidSelRules.Value = Mid(sId, 2)
            End If
        End If
        '处理导出excel相关菜单
        Dim bExprotExlToLocal As Boolean = GetSettings("exprotExlToLocal", 0) <> 0
        If bExprotExlToLocal Then
            Dim esacMgr As New ESCore.ESACMgrClass
            esacMgr.connect(thisConn.m_state, Nothing)
            esacMgr.UserTmpAcl(thisConn.m_state.userId, moBaseBook.BookProp.RtId, bGetAcl, bCanWrite, False)
        End If
        If Not bGetAcl Then
            If m_oBook.maMenus.ContainsKey("tbtn_excel_export") Then
                m_oBook.maMenus("tbtn_excel_export") = "disable"
            Else
                m_oBook.maMenus.Add("tbtn_excel_export", "disable")
            End If
        End If
    End Sub

    ''' <summary>
    ''' 向客户端写入 禁止客户复制等内容
    ''' </summary>
    Public Sub forbidCopy()

        '禁止单据正文右键菜单
        '创建attribute集合
        With CType(Me.Controls(2), HtmlForm).Attributes
            Call .Add("oncontextmenu", "window.event.returnValue=false")
            Call .Add("onselectstart", "toolbar1.items.get(""tbtn_print"").focus();window.event.returnValue = false")
            Call .Add("oncopy", "window.event.returnValue = false")
            Call .Add("oncut", "window.event.returnValue = false")
            Call .Add("onkeydown", "toolbar1.items.get(""tbtn_print"").focus();window.event.returnValue = false")

        End With
        Dim script As String = ""
        script = script & "<SCRIPT LANGUAGE=javascript FOR=document EVENT=oncontextmenu>"
        script = script & " document_oncontextmenu()"
        script = script & "</SCRIPT>"
        script = script & "<SCRIPT ID=clientEventHandlersJS LANGUAGE=javascript>"
        script = script & "function document_oncontextmenu() {window.event.returnValue=false}"
        script = script & "</SCRIPT>"

        script = script & "<SCRIPT LANGUAGE=javascript FOR=document EVENT=onselectstart>"
        script = script & " document_onselectstart()"
        script = script & "</SCRIPT>"
        script = script & "<SCRIPT ID=clientEventHandlersJS LANGUAGE=javascript>"
        script = script & "function document_onselectstart() {toolbar1.items.get(""tbtn_print"").focus();window.event.returnValue = false}"
        script = script & "</SCRIPT>"

        script = script & "<SCRIPT LANGUAGE=javascript FOR=document EVENT=onkeydown>"
        script = script & " document_onkeydown()"
        script = script & "</SCRIPT>"
        script = script & "<SCRIPT ID=clientEventHandlersJS LANGUAGE=javascript>"
        script = script & "function document_onkeydown() {toolbar1.items.get(""tbtn_print"").focus();window.event.returnValue = false}"
        script = script & "</SCRIPT>"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "nocopybody", script)
    End Sub

    '从session中取出 WorkBook 对像
    Private Function ESBook_load() As Boolean
        Dim sKey As String = CStr(ViewState("thisBookKey"))

        Dim bookDatas As Hashtable = CType(Session("bookDatas"), Hashtable)
        m_oBook = New WebBook(thisConn, thisConn.conn)

        moBaseBook = m_oBook.loadFromSession(bookDatas(sKey))

        mbLoadedBook = True
    End Function

    ''' <summary>
    ''' First removes old style sheets of earlier versions of this book, then writes &lt;fn&gt;.css
    ''' once. If the file already exists, it returns True and writes nothing. Concurrent writers are
    ''' coordinated through the Application("WritingCssFiles") table, which must already hold a
    ''' Hashtable.
    ''' </summary>
    Private Function createCssFile() As Boolean
        deleteOldCssFile_(Server.MapPath("../tmpStyles"))
        Dim sFile As String = moBaseBook.BookProp.fn & ".css"
        hidCssFile1.Value = sFile
        sFile = Server.MapPath("../tmpStyles/" & sFile)
        If Not System.IO.File.Exists(sFile) Then
            Dim sw As StreamWriter
            Dim bHasWaitFor As Boolean = False

' Under the Application lock, a file name present in the table means another request is writing
' it. This request then releases the lock, sleeps one second and retries until the entry
' disappears.
TryAgain:
            Application.Lock()
            If CType(Application("WritingCssFiles"), Hashtable).ContainsKey(sFile) Then
                Application.UnLock()
                Thread.Sleep(1000)
                bHasWaitFor = True
                GoTo TryAgain
            Else
                ' A request that had to wait never registers itself. After the other writer
                ' finishes, it returns True below without writing the file.
                If Not bHasWaitFor Then
                    CType(Application("WritingCssFiles"), Hashtable).Add(sFile, Now())
                End If
                Application.UnLock()
            End If

            If bHasWaitFor Then
                createCssFile = True
                Exit Function
            End If

            ' Only the request that registered the file name reaches this point and writes the
            ' file.
            sw = System.IO.File.CreateText(sFile)

            Try

                ' The default body font name comes from the first child's att/standard element of
                ' the book root. The body size is always 10pt.
                Dim oMargins As XmlElement = moBaseBook.moBkRoot.FirstChild.SelectSingleNode("att").SelectSingleNode("standard")
                msFontName = oMargins.GetAttribute("fontname")
                msFontSize = "10"
                '下面2行固定，导致最外层的table元素生成的font-size失效，肯定有冲突的css，不然应该可以起作用的，-但不管冲突的css是什么，在css最前面加上下面2行，肯定不会被冲突css覆盖，这样每个单元元素都有support了，连setFontSize方法都不需要了。
                sw.WriteLine("* {font-size:9pt;}")
                sw.WriteLine("body {")
                sw.WriteLine("margin: 0px;")
                sw.WriteLine(vbTab & "padding: 0px;")
                sw.WriteLine("FONT-SIZE: " & msFontSize & "pt;")
                sw.WriteLine("font-family :" & msFontName & ";}")

                Dim bgColor As String = ""
                Dim Border As String = ""
                Dim FontId As String = ""
                Dim oCssNode As XmlElement = moBaseBook.moCssNode
                If Not oCssNode Is Nothing Then
                    Dim oFonts As XmlElement = oCssNode.SelectSingleNode("fonts")
                    Dim oBorders As XmlElement = oCssNode.SelectSingleNode("borders")
                    Dim oFont As XmlElement
                    Dim oTmp As XmlElement
                    Dim sAlign As String
                    Dim sVertical As String
                    Dim sLayoutFlow As String
                    Dim sFontName As String
                    Dim sFontSize As String
                    Dim sFontColor As String
                    Dim sFontStyle As String
                    Dim aAttAlign() As String
                    ' Each "xl" child becomes a CSS class named after its id attribute. Other
                    ' child elements are ignored.
                    For Each oTmp In oCssNode.ChildNodes
                        If oTmp.Name <> "xl" Then Continue For
                        '找到字体字号信息，设入单元
                        '先找背景色的信息
                        sw.WriteLine("." & oTmp.GetAttribute("id") & " {")
                        bgColor = oTmp.GetAttribute("color")
                        If bgColor <> "" Then sw.WriteLine("background-color:" & bgColor & "!important;")
                        Border = oTmp.GetAttribute("border")
                        ' A non-blank border attribute produces per-side rules. Without one, a
                        ' background colour still yields thin top and left lines in that colour,
                        ' so the cell blends with its fill.
                        If Border.Trim <> "" Then
                            createCssFile_borders(sw, Border, oBorders, bgColor)
                        ElseIf bgColor <> "" Then
                            '设置简洁的表格线 0.5pt
                            sw.WriteLine("border-top:.5pt solid " & bgColor & "!important;")
                            sw.WriteLine("border-left:.5pt solid " & bgColor & "!important;")
                        End If

                        '取出字体的样式
                        FontId = oTmp.GetAttribute("fontid")
                        oFont = oFonts.SelectSingleNode("font[@id='" & FontId & "']")
                        If Not oFont Is Nothing Then
                            sFontName = oFont.GetAttribute("name")
                            If sFontName <> "" Then
                                sw.WriteLine("font-family:" & sFontName & "!important;")
                            End If

                            sFontSize = oFont.GetAttribute("size")
                            If sFontSize <> "" Then
                                sw.WriteLine("font-size:" & sFontSize & "!important;")
                            End If

                            sFontColor = oFont.GetAttribute("color")
                            If sFontColor <> "" Then
                                sw.WriteLine("color:" & sFontColor & "!important;")
                            End If

                            ' The style text is searched for substrings, so values can combine;
                            ' "bold italic" writes both font-weight and font-style.
                            sFontStyle = oFont.GetAttribute("style")
                            If sFontStyle <> "" Then
                                If sFontStyle.IndexOf("bold") >= 0 Then
                                    sw.WriteLine("font-weight:bold!important;")

                                End If
                                If sFontStyle.IndexOf("italic") >= 0 Then
                                    sw.WriteLine("font-style:italic!important;")
                                End If
                                If sFontStyle.IndexOf("underline") >= 0 Then
                                    sw.WriteLine("text-decoration:underline!important;")
                                End If
                            End If
                        End If

                        '有的元素才取
                        If oTmp.Attributes.GetNamedItem("align") IsNot Nothing Then
                            sAlign = oTmp.GetAttribute("align")
                        Else
                            sAlign = ",,"
                        End If
                        aAttAlign = sAlign.Split(",")
                        sAlign = aAttAlign(0)
                        sVertical = aAttAlign(1)
                        sLayoutFlow = aAttAlign(2)
                        If sAlign <> "" Then
                            sw.WriteLine("text-align:" & sAlign & "!important;")
                        End If
                        ' Maps the vertical alignment names "bottom" and "center" to the CSS
                        ' values text-bottom and middle. Any other value is written as given.
                        If sVertical = "bottom" Then
                            sVertical = "text-bottom"
                        End If
                        If sVertical = "center" Then
                            sVertical = "middle"
                        End If
                        If sVertical <> "" Then
                            sw.WriteLine("vertical-align:" & sVertical & "!important;")
                        End If
                        '文字竖排
                        If sLayoutFlow = "1" Then
                            sw.WriteLine("layout-flow : vertical-ideographic!important;")
                        End If
                        '自动调整行高（自动换行）
                        If oTmp.Attributes.GetNamedItem("aw") IsNot Nothing Then
                            sw.WriteLine("overflow : auto;")
                            '自动换行，如果单元格有floatx: right会有遮盖，也有的会超出单元格
                            sw.WriteLine("word-wrap : break-word;")
                        End If
                        sw.WriteLine("}")
                    Next

                End If
            Catch ex As Exception

            Finally

                ' Runs even after an error, so the stream is closed and the registry entry
                ' removed. Requests waiting in the retry loop can then stop.
                sw.Flush()
                sw.Close()

                Application.Lock()
                CType(Application("WritingCssFiles"), Hashtable).Remove(sFile)
                Application.UnLock()
            End Try

        Else
            createCssFile = True
        End If

    End Function

    ''' <summary>
    ''' border is a space-separated list of border ids read in the order top, bottom, left, right,
    ''' matching aType. "0" means no border for that side. For example, "3 0 0 5" with background
    ''' #fff writes top from id 3, nothing for bottom, ".5pt solid #fff" for left, and right from id
    ''' 5.
    ''' </summary>
    Private Sub createCssFile_borders(ByRef sw As System.IO.StreamWriter, ByVal border As String, ByVal oBordersNode As XmlElement, ByVal bgColor As String)
        Dim sBordersStr As String = border
        Dim oBorders = sBordersStr.Split(" ")
        Dim aType() As String = New String() {"border-top", "border-bottom", "border-left", "border-right"}
        Dim i As Integer
        Dim oTmp As XmlElement
        Dim sColor As String
        Dim sWeight As String
        Dim sStyle As String
        For i = 0 To UBound(oBorders)

            If oBorders(i) <> "0" Then
                oTmp = oBordersNode.SelectSingleNode("border[@id='" & oBorders(i) & "']")
                ' A border entry without a color attribute is drawn in black.
                If oTmp.Attributes.GetNamedItem("color") Is Nothing Then
                    sColor = "black"
                Else
                    sColor = oTmp.GetAttribute("color")
                End If
                sWeight = oTmp.GetAttribute("weight")
                ' The weight text is compared numerically: 2 gives .5pt, -4138 gives 1.5pt, 4
                ' gives 2pt, and anything else falls back to .5pt.
                Select Case sWeight
                    Case 2
                        sWeight = ".5pt"
                    Case -4138
                        sWeight = "1.5pt"
                    Case 4
                        sWeight = "2pt"
                    Case Else
                        sWeight = ".5pt"
                End Select
                sStyle = oTmp.GetAttribute("style")
                ' Style codes are compared as text. The listed codes map to solid, dashed, double
                ' or dotted, and any other code is drawn solid.
                Select Case sStyle
                    Case "1" '实线
                        sStyle = "solid"
                    Case "-4115", "4", "5" '虚线
                        sStyle = "dashed"
                    Case "13"
                        sStyle = "dashed"
                    Case "-4119"
                        sStyle = "double"
                    Case "-4118"
                        sStyle = "dotted"
                    Case Else
                        sStyle = "solid"
                End Select
                sw.WriteLine(aType(i) & ": " & sWeight & " " & sStyle & " " & sColor & "!important;")
            ElseIf bgColor <> "" AndAlso (i = 0 Or i = 2) Then
                sw.WriteLine(aType(i) & ": .5pt solid " & bgColor & "!important;")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the sheet tabs and one panel per sheet from the book XML, then places floating
    ''' pictures. Nothing is built when the template root is missing, so PanelTotal then stays
    ''' empty.
    ''' </summary>
    Public Sub createWindow()
        If moBaseBook.moTpRoot Is Nothing Then Exit Sub

        '清空容器
        PanelTotal.Controls.Clear()
        trSheets.Controls.Clear()

        Dim nos As Integer
        Dim no As Integer
        Dim SNode As XmlElement
        Dim str As String = ""

        '得到sheets个数
        Dim MaxNo, BtnNo As Integer
        Try
            ' MaxNo is the tab index of the last visible sheet. For example, with three sheets and
            ' the second hidden, MaxNo is 1.
            MaxNo = moBaseBook.moBkRoot.SelectNodes("sh[not(@hide)]").Count - 1

            createWindow_newSheetsPosBtn(trSheetsPos, MaxNo)

            BtnNo = -1

            For nos = 0 To moBaseBook.moBkRoot.ChildNodes.Count - 1
                no = nos
                ' Sheets are looked up by @i = nos + 1, so the i attributes must run from 1 to the
                ' child count for every lookup to find a node.
                SNode = moBaseBook.moBkRoot.SelectSingleNode("sh[@i=" & nos + 1 & "]")
                'sheet隐藏
                If SNode.Attributes.GetNamedItem("hide") Is Nothing OrElse CDbl(SNode.GetAttribute("hide")) = 0 Then
                    BtnNo = BtnNo + 1
                    ' txtCurSheet holds a 0-based sheet index that counts hidden sheets, while
                    ' txtCurBtn holds the index among visible tabs. With sheet 0 hidden, the
                    ' defaults become "1" and "0". On postbacks the posted values are kept.
                    If txtCurSheet.Value = "" Then
                        txtCurSheet.Value = no
                        txtCurBtn.Value = BtnNo
                    End If
                    '下面newSheet方法中用到supportZoom,工具栏中缩放按钮用到
                    createWindow_newSheetsBtn(SNode, CType(Application("waBgColor"), String), trSheets, no, BtnNo, MaxNo)
                End If
                ' Hidden sheets still get a panel, so Panel<n> always matches the sheet index.
                ' Their btn attribute repeats the index of the last visible tab before them.
                createWindow_newSheet(SNode, no, BtnNo)
            Next

            createWindow_createTmpPic()
        Catch ex As XmlException
            errWindow.errDebug(Me, ex.LineNumber, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adds four navigation cells that call clkSheetPos with begin, left, right and end. Only left
    ''' and right pass maxNo. The row is positioned absolutely at the top left.
    ''' </summary>
    Private Sub createWindow_newSheetsPosBtn(ByRef tr As HtmlTableRow, ByVal maxNo As Integer)
        Dim td As HtmlTableCell
        With tr
            .Cells.Clear()

            td = New HtmlTableCell
            With td
                .InnerHtml = "<img src='../images/sheet_left_begin.gif' style='width:15px; height:15px' border='0' onmouseover=javascript:this.src='../images/sheet_left_begin_blue.gif' onmouseout=javascript:this.src='../images/sheet_left_begin.gif' >"
                .Attributes.Add("style", "border-bottom: 1px solid black;cursor:hand;")
                .Attributes.Add("language", "JScript")
                .Attributes.Add("onclick", "jscript:clkSheetPos('begin');")
            End With
            .Cells.Add(td)
            td = New HtmlTableCell
            With td
                .InnerHtml = "<img src='../images/sheet_left.gif' style='width:15px; height:15px' border='0' onmouseover=javascript:this.src='../images/sheet_left_blue.gif' onmouseout=javascript:this.src='../images/sheet_left.gif' >"
                .Attributes.Add("style", "border-bottom: 1px solid black;cursor:hand;")
                .Attributes.Add("language", "JScript")
                .Attributes.Add("onclick", "jscript:clkSheetPos('left'," & maxNo & ");")
            End With
            .Cells.Add(td)
            td = New HtmlTableCell
            With td
                .InnerHtml = "<img src='../images/sheet_right.gif' style='width:15px; height:15px' border='0' onmouseover=javascript:this.src='../images/sheet_right_blue.gif' onmouseout=javascript:this.src='../images/sheet_right.gif' >"
                .Attributes.Add("style", "border-bottom: 1px solid black;cursor:hand;")
                .Attributes.Add("language", "JScript")
                .Attributes.Add("onclick", "jscript:clkSheetPos('right'," & maxNo & ");")
            End With
            .Cells.Add(td)
            td = New HtmlTableCell
            With td
                .InnerHtml = "<img src='../images/sheet_right_end.gif' style='width:15px; height:15px' border='0' onmouseover=javascript:this.src='../images/sheet_right_end_blue.gif' onmouseout=javascript:this.src='../images/sheet_right_end.gif' >"
                .Attributes.Add("style", "border-bottom: 1px solid black;cursor:hand;")
                .Attributes.Add("language", "JScript")
                .Attributes.Add("onclick", "jscript:clkSheetPos('end');")
            End With
            .Cells.Add(td)
            .Attributes.Add("style", " position:absolute;left:0px;top:0px;z-index:1;")
        End With
    End Sub


    ''' <summary>
    ''' Appends one tab to the tab row. A leading 8px cell is added only when the row is still
    ''' empty. The name cell calls clkSheet with the sheet index (gridNo), while no is the visible
    ''' tab index. A sheet named "_workflow" (any case) keeps its cells but its name cell is hidden.
    ''' </summary>
    Private Sub createWindow_newSheetsBtn(ByVal SNode As XmlElement, ByVal fontColor As String, ByRef tr As HtmlTableRow, ByVal gridNo As Integer, ByVal no As Integer, ByVal maxNo As Integer)
        Dim td As HtmlTableCell
        Dim sn As String = SNode.Attributes("n").Value.Trim
        Dim btnNo As Integer = CType(txtCurBtn.Value, Integer)

        With tr
            If .Controls.Count = 0 Then
                td = New HtmlTableCell
                td.Width = "8px"
                If no = btnNo Then
                    td.InnerHtml = "<img src='../images/1.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid white;")
                Else
                    td.InnerHtml = "<img src='../images/5.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid black;")
                End If
                .Cells.Add(td)
            End If

            '中间的单元格 (sheet名称)
            td = New HtmlTableCell
            With td
                .Align = "Center"
                .NoWrap = True
                If sn.ToLower <> "_workflow" Then
                    .InnerText = SNode.Attributes("n").Value.Trim
                    ' The tab width is 15px per character of the trimmed name; "Sheet1" gives
                    ' 90px.
                    .Width = (.InnerText.Trim.Length * 15) & "px"

                    .Attributes.Add("language", "JScript")
                    .Attributes.Add("onclick", "jscript:clkSheet(" & gridNo & "," & maxNo & ");")
                    If no = btnNo Then
                        .BgColor = "white"
                        .Attributes.Add("style", "cursor:hand;border-top: 1px solid white;border-bottom: 1px solid black;")
                    Else
                        .BgColor = "#D4D0C8"
                        .Attributes.Add("style", "cursor:hand;border-top: 1px solid black;border-bottom: 1px solid black;")
                    End If
                Else
                    '隐藏
                    td.Style.Add("display", "none")
                End If

            End With
            .Cells.Add(td)
            '右边的分隔单元格
            td = New HtmlTableCell
            td.Width = "8px"
            ' The right-hand separator image depends on the selection. For example, with maxNo 2
            ' and tab 1 selected, tab 0 gets 6.gif (the next tab is selected), tab 1 gets 2.gif,
            ' and tab 2 gets 4.gif followed by the lastCell filler.
            If no <> maxNo Then
                If no = btnNo Then
                    td.InnerHtml = "<img src='../images/2.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid white;")
                ElseIf no + 1 = btnNo Then
                    td.InnerHtml = "<img src='../images/6.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid black;")
                Else
                    td.InnerHtml = "<img src='../images/3.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid black;")
                End If
            Else
                If no = btnNo Then
                    td.InnerHtml = "<img src='../images/7.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid white;")
                Else
                    td.InnerHtml = "<img src='../images/4.gif' border='0'>"
                    td.Attributes.Add("style", "border-top: 1px solid black;")
                End If
            End If
            .Cells.Add(td)
            If no = maxNo Then
                td = New HtmlTableCell
                td.InnerHtml = "&nbsp;"
                td.BgColor = "#D4D0C8"
                td.Attributes.Add("class", "lastCell")
                td.NoWrap = True
                .Cells.Add(td)
            End If
        End With


    End Sub

    ''' <summary>
    ''' Creates Panel&lt;no&gt; for one sheet. It adds the main table and the scroll panel only when
    ''' the sheet's last row and last column are non-zero.
    ''' </summary>
    Private Sub createWindow_newSheet(ByRef SNode As XmlElement, ByVal no As Integer, ByVal sheetBtnNo As Integer)
        '行数
        Dim rowNum As Long

        '列数
        Dim colNum As Long

        '创建div控件
        Dim newPanel As New Panel
        With newPanel
            .ID = "Panel" & no.ToString
            .Attributes.Add("btn", sheetBtnNo)
        End With

        PanelTotal.Controls.Add(newPanel)

        '得到总行数 与总列数
        colNum = CType(SNode.GetAttribute("c1"), Long) + CType(SNode.GetAttribute("cn"), Long) - 1
        rowNum = CType(SNode.GetAttribute("r1"), Long) + CType(SNode.GetAttribute("rn"), Long) - 1

        If rowNum = 0 Or colNum = 0 Then
            '正常情况不会出现
        Else
            '创建表格构架
            createWindow_createTable(newPanel, no)

            createWindow_createScroll(newPanel, no)
        End If

    End Sub

    Private Function createWindow_createScroll(ByVal oPanel As Panel, ByVal no As Integer)
        Dim newPanel As New Panel
        With newPanel
            .ID = "pnlScrollPanel" & no.ToString
            .Attributes.Add("class", "scrollPanel")
        End With
        oPanel.Controls.Add(newPanel)

    End Function
    ''' <summary>
    ''' Builds an editor bar panel holding a one-cell table with an input of class "editor". IDs
    ''' carry the sheet index, like the other per-sheet controls.
    ''' </summary>
    Private Function createEditorBar(ByVal oPanel As Panel, ByVal no As Integer)
        Dim newPanel As New Panel
        With newPanel
            .ID = "pnlEditorBarPanel" & no.ToString
            .Attributes.Add("class", "editorBar")
        End With
        oPanel.Controls.Add(newPanel)

        Dim tbMainPanel As HtmlGenericControl = New HtmlGenericControl("table")
        With tbMainPanel
            .ID = "tbEditorBarContainerTable" & no.ToString
            .Attributes.Add("CellSpacing", 0)
            .Attributes.Add("CellPadding", 0)
            .Style.Add("width", "100%")
        End With

        Dim tr As HtmlGenericControl = New HtmlGenericControl("tr")
        Dim treditor As HtmlGenericControl = New HtmlGenericControl("input")
        treditor.Attributes.Add("class", "editor")
        Dim td As HtmlGenericControl = New HtmlGenericControl("td")

        td.Controls.Add(treditor)
        tr.Controls.Add(td)
        tbMainPanel.Controls.Add(tr)
        newPanel.Controls.Add(tbMainPanel)

    End Function
    ''' <summary>
    ''' 创建表格构架
    ''' </summary>
    Private Function createWindow_createTable(ByVal oPanel As Panel, ByVal no As Integer)
        Dim newPanel As New Panel
        Dim tbMainPanel As HtmlGenericControl
        With newPanel
            .ID = "PanelMain" & no.ToString
            .Attributes.Add("class", "mainPanel")
        End With
        oPanel.Controls.Add(newPanel)


        tbMainPanel = New HtmlGenericControl("table")
        '设置不生成_viewstate输入控件
        tbMainPanel.EnableViewState = False
        With tbMainPanel
            .ID = "Grid" & no.ToString
            .Attributes.Add("CellSpacing", 0)
            '将 内边距改成 0
            .Attributes.Add("CellPadding", 0)
            If moBaseBook.moSheetInfo(no)("DisplayGridline") Then
                .Attributes.Add("class", cstMainTableClassName)
            Else
                .Attributes.Add("class", "SimpleResultTable2")
            End If
        End With
        newPanel.Controls.Add(tbMainPanel)


    End Function

    ''' <summary>
    ''' 创建列标题及行标题
    ''' </summary>
    Private Sub createWindow_createRuler(ByVal oPanel As Panel, ByVal no As Integer)
        Dim rowLoaded As Long

        '列标题table
        Dim oTableMainH As HtmlGenericControl
        '列标题单元格
        Dim cell As HtmlGenericControl
        '行标题table
        Dim oTableMainV As HtmlGenericControl
        '行标题所在行
        Dim rowV As HtmlGenericControl
        '行标题单元格
        Dim cellV As HtmlGenericControl
        Dim iRow As Long
        Dim iCol As Long
        Dim mainTable As HtmlGenericControl
        Dim nextRoot As HtmlGenericControl
        Dim sStyle As String
        '获取已生成的主体表格
        mainTable = oPanel.FindControl("Grid" & no.ToString)
        ' The first child of the grid is the thead holding row 0, whose cells carry the column
        ' widths copied into the header cells.
        nextRoot = mainTable.Controls(0)

        '创建列标题(th)
        Dim pnlRulerNest1V As Panel

        pnlRulerNest1V = New Panel
        With pnlRulerNest1V
            .ID = "RulerPaneH" & no.ToString
            .Attributes.Add("class", "topPanel")
        End With

        oPanel.Controls.Add(pnlRulerNest1V)

        oTableMainH = New HtmlGenericControl("table")
        pnlRulerNest1V.Controls.Add(oTableMainH)
        With oTableMainH
            .ID = "rulerTableH" & no.ToString
            .Attributes.Add("CellSpacing", 0)
            .Attributes.Add("CellPadding", 0)
            .Attributes.Add("class", cstHeadClassName)

            Dim oCellRoot As New HtmlGenericControl("thead")
            oTableMainH.Controls.Add(oCellRoot)
            sStyle = ""
            For iCol = 0 To nextRoot.Controls.Count - 1
                sStyle = CType(nextRoot.Controls(iCol), HtmlGenericControl).Attributes("style")
                If IsNothing(sStyle) Then
                    sStyle = ""
                End If

                cell = New HtmlGenericControl("th")
                If iCol > 0 Then
                    cell.InnerText = ColCombiner(iCol)
                End If
                If sStyle.Length > 0 Then
                    cell.Attributes.Add("style", sStyle)
                End If
                ' Header column 1 always gets a fixed 22px height, and header row 1 gets a fixed
                ' 38px width, whatever the copied style said.
                If iCol = 1 Then
                    cell.Style.Remove("height")
                    cell.Style.Add("height", cstHeaderHeight)
                End If

                cell.Attributes.Add("name", "th")
                cell.Attributes.Add("x", 0)
                cell.Attributes.Add("y", iCol)
                oCellRoot.Controls.Add(cell)
            Next
        End With

        '创建行标题(th)
        Dim pnlRulerNest2V As Panel
        pnlRulerNest2V = New Panel
        With pnlRulerNest2V
            .ID = "RulerPaneV" & no.ToString
            .Attributes.Add("class", "leftPanel")
        End With

        oPanel.Controls.Add(pnlRulerNest2V)

        oTableMainV = New HtmlGenericControl("table")
        pnlRulerNest2V.Controls.Add(oTableMainV)
        With oTableMainV
            .ID = "rulerTableV" & no.ToString
            .Attributes.Add("CellSpacing", 0)
            .Attributes.Add("CellPadding", 0)
            .Attributes.Add("style", mainTable.Attributes("style"))
            .Attributes.Add("class", cstHeadClassName)

            ' The loop runs from 0 to rowsLoaded inclusive, matching the rows
            ' createWindow_fillTable added, so the grid has rowsLoaded + 1 children.
            rowLoaded = moBaseBook.moSheetInfo(no)("rowsLoaded")

            '填表
            For iRow = 0 To rowLoaded
                sStyle = CType(mainTable.Controls(iRow), HtmlGenericControl).Attributes("style")
                If IsNothing(sStyle) Then
                    sStyle = ""
                End If
                rowV = New HtmlGenericControl("tr")
                oTableMainV.Controls.Add(rowV)
                If sStyle.Length > 0 Then
                    rowV.Attributes.Add("style", sStyle)
                    '为了解决分组调用
                    '这样就变现出来了  已在后台取消 主要用于前台分组的隐藏
                    rowV.Style.Remove("display")
                End If


                sStyle = CType(mainTable.Controls(iRow).Controls(0), HtmlGenericControl).Attributes("style")
                If IsNothing(sStyle) Then
                    sStyle = ""
                End If
                cellV = New HtmlGenericControl("th")
                If iRow > 0 Then
                    cellV.InnerText = iRow
                End If
                If sStyle.Length > 0 Then
                    cellV.Attributes.Add("style", sStyle)
                    '解决分组调用
                    cellV.Style.Remove("display")
                End If
                '第一行
                If iRow = 1 Then
                    cellV.Style.Add("width", cstHeaderWidth)
                End If
                cellV.Attributes.Add("name", "th")
                cellV.Attributes.Add("x", iRow)
                cellV.Attributes.Add("y", 0)

                rowV.Controls.Add(cellV)


            Next

        End With

    End Sub
    ''' <summary>
    '''   向单元格中写入 内容,设置表格的划线
    ''' </summary>
    Public Sub createWindow_fillTables()
        Dim shInfo As Hashtable
        Dim tHtml As HtmlGenericControl
        Dim sno As Integer
        For sno = 0 To moBaseBook.moSheetInfo.Count - 1
            shInfo = moBaseBook.moSheetInfo(sno)

            '隐藏
            If shInfo("isHide") Then Continue For
            '取得控件html
            tHtml = PanelTotal.FindControl("Panel" & sno.ToString).FindControl("Grid" & sno.ToString)
            createWindow_fillTable(CType(moBaseBook.ArrV(sno), ArrayList), tHtml, shInfo, sno)
            If shInfo("DisplayHeader") Then createWindow_createRuler(PanelTotal.FindControl("Panel" & sno.ToString), sno)

        Next

    End Sub

    ''' <summary>
    '''   向单元格中写入 内容,设置表格的划线
    ''' </summary>
    Private Sub createWindow_fillTable(ByRef arrT As ArrayList, ByRef t As HtmlGenericControl, ByRef shInfo As Hashtable, ByVal sheetNo As Integer)
        Dim row As Long
        Dim col As Long
        Dim cols As ArrayList
        Dim cell As Hashtable
        Dim td As HtmlGenericControl
        Dim nextRoot As HtmlGenericControl
        nextRoot = New HtmlGenericControl("thead")
        '进行性能优化 自动第一次加载的行数
        Dim iRowsLoaded As Integer = Math.Min(mlLoadingMaxRows, shInfo("rows"))

        If iRowsLoaded <= 0 Then iRowsLoaded = shInfo("rows")

        ' Stored in the sheet info so createWindow_createRuler and the client know how many rows
        ' exist in the markup. It is kept with the book when the book is saved to the session.
        appendProp(shInfo, "rowsLoaded", iRowsLoaded)

        For row = 0 To iRowsLoaded
            If row > 0 Then
                '确定tr
                nextRoot = New HtmlGenericControl("tr")
            End If

            t.Controls.Add(nextRoot)
            cols = arrT(row)
            For col = 0 To shInfo("cols")
                '确定cell
                cell = cols(col)
                td = New HtmlGenericControl(IIf(row = 0 OrElse col = 0, "th", "td"))
                '设置列宽
                If row = 0 And col = 0 Then
                    If cell.ContainsKey("width") Then
                        td.Style.Add("width", cell("width"))
                    End If
                    If cell.ContainsKey("height") Then
                        td.Style.Add("height", cell("height"))
                    End If
                ElseIf row = 0 Then
                    td.Attributes.Add("name", "th")
                    If cell.ContainsKey("width") Then
                        td.Style.Add("width", cell("width"))
                    End If
                ElseIf col = 0 Then
                    If cell.ContainsKey("height") Then
                        td.Style.Add("height", cell("height"))
                        nextRoot.Style.Add("height", cell("height"))

                    End If
                    '当td单元格的风格为不可见时，tr也要不可见
                    If cell.ContainsKey("s") AndAlso cell("s") = editStyle.NoneNoneRow Then
                        '外部select元素会遮盖这行
                        nextRoot.Style.Add("visibility", "hidden")
                    End If
                End If

                td.Attributes.Add("x", row)
                td.Attributes.Add("y", col)
                setTd(td, cell, t, sheetNo, row, col, arrT)
                nextRoot.Controls.Add(td)
            Next
        Next

    End Sub
    ''' <summary>
    ''' 增加 style属性
    ''' </summary>
    Private Sub setTd(ByRef td As HtmlGenericControl, ByRef oCell As Hashtable, ByRef t As HtmlGenericControl, ByVal sheetNo As Integer, ByVal r As Long, ByVal c As Long, ByRef arrT As ArrayList)
        '计算cell类型
        If oCell.ContainsKey("css") Then
            td.Attributes.Add("class", oCell("css"))
        End If
        Dim bStyle As editStyle
        If oCell.ContainsKey("s") Then
            bStyle = CType(oCell("s"), Integer)
        Else
            bStyle = editStyle.Normal
        End If
        If oCell.ContainsKey("mc") Then '对照关系 列 
            td.Attributes.Add("mc", CType(oCell("mc"), String))
        End If
        If oCell.ContainsKey("mr") Then '对照关系 行
            td.Attributes.Add("mr", CType(oCell("mr"), String))
        End If
        If oCell.ContainsKey("auto") Then '快速求和
            td.Attributes.Add("auto", CType(oCell("auto"), String))
        End If
        Select Case bStyle
            Case editStyle.HideCell
                td.Style.Add("display", "none")
                '隐藏
            Case editStyle.NoneNoneRow
                '内容包含tr 则隐藏
                td.Style.Add("visibility", "hidden")
            Case editStyle.MergeCell
                If oCell.ContainsKey("rowSpan") Then
                    td.Attributes.Add("rowSpan", CType(oCell("rowSpan"), String))
                End If
                If oCell.ContainsKey("colSpan") Then
                    td.Attributes.Add("colSpan", CType(oCell("colSpan"), String))
                End If

            Case Else
                If oCell.ContainsKey("v") AndAlso bStyle >= 0 Then
                    td.Attributes.Add("v", CType(oCell("v"), String))
                End If
                Dim i As Integer
                For i = 0 To moAtts.Length - 1
                    If oCell.ContainsKey(moAtts(i)) Then
                        td.Attributes.Add(moAtts(i), CType(oCell(moAtts(i)), String))
                    End If
                Next

                Dim bType As Integer
                If oCell.ContainsKey("bt") Then
                    bType = CType(oCell("bt"), Integer)
                Else
                    bType = editType.Txt
                End If

                If bType = editType.Image Then '处理图片
                    td.InnerHtml = MakeImg(oCell, sheetNo, r, c, arrT, mRm)
                ElseIf bType = editType.Link Then '处理超链接

                    td.InnerHtml = MakeHref(oCell, Me)

                Else
                    '要处理日期格式
                    td.InnerHtml = MakeTxt(oCell, r, c, moBaseBook.BookProp.kk)
                End If

        End Select
    End Sub


    ''' <summary>
    ''' Places floating pictures whose utype is "1" into the matching sheet's PanelMain as
    ''' absolutely positioned divs. The first missing panel stops the whole loop.
    ''' </summary>
    Private Sub createWindow_createTmpPic()
        '处理图片
        Dim pnew As Panel
        Dim pnew2 As Panel
        Dim mainPanel As Panel
        Dim oDiv As Panel
        Dim oImg As Label
        Dim img As System.Drawing.Image
        Dim path, scaleX, scaleY, divHeight, divWidth, divLeft, divTop, sUnit As String
        Dim sSheet As String
        Dim tRoot As XmlElement = moBaseBook.moTpRoot.SelectSingleNode("WebContent/pics")
        Dim oImgNode As XmlElement

        If tRoot Is Nothing Then Exit Sub
        If Not tRoot.HasChildNodes Then Exit Sub
        '读取子节点
        For Each oImgNode In tRoot.ChildNodes

            '临时图标
            If oImgNode.GetAttribute("utype") <> "1" Then Continue For
            If oImgNode.GetAttribute("sh") <> "" Then
                sSheet = CStr(CInt(oImgNode.GetAttribute("sh")) - 1)
            End If
            divLeft = oImgNode.GetAttribute("l")
            divTop = oImgNode.GetAttribute("t")
            divHeight = oImgNode.GetAttribute("h")
            divWidth = oImgNode.GetAttribute("w")
            '坐标不用调整
            pnew = Me.FindControl("PanelTotal")
            If pnew Is Nothing Then Exit Sub
            pnew2 = pnew.FindControl("Panel" & sSheet)
            If pnew2 Is Nothing Then Exit Sub
            mainPanel = pnew2.FindControl("PanelMain" & sSheet)
            If mainPanel Is Nothing Then Exit Sub
            path = (Request.PhysicalApplicationPath & "chart\" & oImgNode.GetAttribute("path")).Replace("\"c, System.IO.Path.DirectorySeparatorChar)
            If System.IO.File.Exists(path) Then
                img = System.Drawing.Image.FromFile(path)
            Else
                img = Nothing
            End If
            If img IsNot Nothing Then
                scaleX = img.HorizontalResolution
                scaleY = img.VerticalResolution
                img.Dispose()
            Else
                scaleX = 96
                scaleY = 96
            End If

            ' Positions are shifted by 17pt down and 29pt right.
            divTop = CDbl(divTop) + 17
            divLeft = CDbl(divLeft) + 29

            ' Sizes are converted from points to pixels using the image's resolution. For example,
            ' width 144 at 96 dpi gives 144*96/72 = 192px. A missing file is treated as 96 dpi.
            divWidth = CDbl(divWidth) * CDbl(scaleX) / 72
            divHeight = CDbl(divHeight) * CDbl(scaleY) / 72
            sUnit = "px"

            oDiv = New Panel
            oDiv.Attributes.Add("style", "left:" & divLeft & "pt;" & _
                                "top:" & divTop & "pt;position:absolute;z-index:4;")

            Dim URL As String = Request.Url.ToString
            ' The image URL keeps everything before the first capital "A" in the request URL, then
            ' appends "chart/" and the path attribute.
            If URL.Split("A").Length > 0 Then
                path = Request.Url.ToString.Split("A")(0) & "chart/" & oImgNode.GetAttribute("path")
            Else
                path = ""
            End If
            Dim sMove As String
            sMove = oImgNode.GetAttribute("ismove")
            oImg = New Label
            '不允许移动
            If sMove = "0" Then
                oImg.Text = "<img  src='" & path & "'   height='" & divHeight & sUnit & "' width='" & divWidth & sUnit & "'/><br/>"
            Else
                oImg.Text = "<img  src='" & path & "' onmousedown='ES.chart.moveChart(this.parentElement.parentElement)' class='chart'  height='" & divHeight & sUnit & "' width='" & divWidth & sUnit & "'/><br/>"

            End If
            oDiv.Controls.Add(oImg)
            mainPanel.Controls.Add(oDiv)

        Next

    End Sub

    ''' <summary>
    ''' RulesManul and RulesMenu both use the form "ids|names", with comma-separated lists paired by
    ''' position. "1,2|A,B" gives rows (1,A) and (2,B). Each names list needs at least as many
    ''' entries as its ids list. Automatic rules are reached only when manual rules exist, because
    ''' of the early exit.
    ''' </summary>
    Public Sub bindAppRulesGrid()
        If Len(moBaseBook.BookProp.RulesManul) = 0 Then Exit Sub
        '手动规则
        Dim dtRule As New DataTable
        Dim dcRule As DataColumn

        dcRule = New DataColumn("Id")
        dtRule.Columns.Add(dcRule)
        dcRule = New DataColumn("Name")
        dtRule.Columns.Add(dcRule)

        Dim tmpIds() As String
        Dim tmpNames() As String
        tmpIds = moBaseBook.BookProp.RulesManul.Split("|")(0).Split(",")
        tmpNames = moBaseBook.BookProp.RulesManul.Split("|")(1).Split(",")
        Dim i As Integer
        Dim dr As DataRow
        For i = 0 To tmpIds.Length - 1
            dr = dtRule.NewRow
            dr("Id") = tmpIds(i)
            dr("Name") = tmpNames(i)
            dtRule.Rows.Add(dr)
        Next
        With GridRules
            .HeaderStyle.BackColor = System.Drawing.Color.FromName(CType(Application("thBgColor"), String))
            .DataSource = dtRule
            ' On an HttpException the error is reported and binding is attempted once more,
            ' without the custom border style.
            Try
                .DataBind()
                .Attributes.Add("style", "margin-left:15px;border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;width:96%;")
            Catch ex As HttpException
                errWindow.errDebug(Me, ex.ErrorCode, ex.Message, True)
                .DataBind()
            End Try

            ' The first control of the grid wraps its inner table, whose first item is the header
            ' row. Its aSelect anchor is wired to select all rows on the client.
            Dim lstHeader As HtmlAnchor = CType(CType(.Controls(0).Controls(0), DataGridItem).FindControl("aSelect"), HtmlAnchor)
            If Not lstHeader Is Nothing Then
                lstHeader.Attributes.Add("onclick", "javascript:selectAll('" & Me.GridRules.ID & "');return false;")
                lstHeader.Attributes.Add("href", "#")
            End If

        End With


        '自动规则
        If Len(moBaseBook.BookProp.RulesMenu) = 0 Then Exit Sub
        tmpIds = moBaseBook.BookProp.RulesMenu.Split("|")(0).Split(",")
        tmpNames = moBaseBook.BookProp.RulesMenu.Split("|")(1).Split(",")
        Dim j As Integer = 0
        ' Each automatic rule becomes a menu entry btnRule1, btnRule2 and so on, with value
        ' "name|id". PreRender emits these as thisRuleMenu.
        For i = 0 To tmpIds.Length - 1
            j = j + 1
            m_oBook.dealRuleMenu("btnRule" & (i + 1), tmpNames(i) & "|" & tmpIds(i))
        Next
    End Sub

    ''' <summary>
    ''' Sends three kinds of cached data as startup scripts under separate keys: the tree info
    ''' gathered by GetTreeInfo, the ops table read from the local database for this book key, and
    ''' the format specifications converted from XML to JSON. Each part is sent only when it has
    ''' content.
    ''' </summary>
    Private Sub forClient_createClientCache()
        Dim hash As New Hashtable
        m_oBook.GetTreeInfo(hash, moBaseBook.moTpRoot, moBaseBook.moTsNode)

        If hash.Count > 0 Then
            Dim strb As New StringBuilder
            strb.Append("<SCRIPT LANGUAGE=javascript>")
            Dim curName As Object
            For Each curName In hash.Keys
                strb.Append("addActiveBookProp(""" & curName & """,""" & toJson(hash(curName), True) & """);")
            Next
            strb.Append("</SCRIPT>")
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "clientcache_proctable", strb.ToString)
        End If
        '向 client 写入 ops
        Dim myHashOps As Hashtable
        myHashOps = localDB.getOpsHash(thisConn.conn, moBaseBook.BookProp.kk)
        If myHashOps.Count > 0 Then
            '创建stringbuider 对像
            Dim stBuilder As New StringBuilder
            stBuilder.Append("<script language='javascript'>")
            stBuilder.Append("ops=eval(""(" & toJson(myHashOps, True) & ")"");")
            stBuilder.Append("</script>")
            Page.ClientScript.RegisterStartupScript(Me.GetType, "InitDataScript", stBuilder.ToString)
        End If

        '输出格式对照表
        If moBaseBook.moStsRoot IsNot Nothing Then
            Dim formatSpecs As Object = Xml2Json(moBaseBook.moStsRoot, True)
            Dim str As String = "<script language=""JavaScript"">"
            str += "addActiveBookProp(""formatSpec"", '" & formatSpecs & "');"
            str += "</script>"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "formatSpecScript", str)
        End If
    End Sub

    ''' <summary>
    ''' Builds the ES.ActiveBook assignments. Read-only books get only the common flags. Editable
    ''' books also get the save URL, task name, calculation rules to run before saving, dirty buffer
    ''' size and tree refresh flag.
    ''' </summary>
    Private Sub forClient_setActiveBookAtt()
        Dim sReturn As String = ""
        '---决定 excel是只读
        sReturn = "ES.ActiveBook.readonly = " & moBaseBook.BookProp.IsReadOnly.ToString.ToLower & ";" & vbCrLf

        sReturn = sReturn & "ES.ActiveBook.appMenu = " & moBaseBook.BookProp.hasRulesMenu.ToString.ToLower & ";" & vbCrLf
        '---决定 excel是否可以允许复制
        sReturn = sReturn & "ES.ActiveBook.forbidCopy = " & moBaseBook.BookProp.ForbidCopy.ToString.ToLower & ";" & vbCrLf
        ' ---决定了标题的提示时间
        sReturn = sReturn & "ES.ActiveBook.tipDelay = " & moBaseBook.BookProp.TipDelay & ";" & vbCrLf
        '---加载了一个 sheetInfo 对像
        sReturn = sReturn & "addActiveBookProp('sheetInfo', """ & toJson(moBaseBook.moSheetInfo, True) & """);"
        sReturn = sReturn & "ES.ActiveBook.BrowserLang = """ & Thread.CurrentThread.CurrentUICulture.Name.ToLower & """;" & vbCrLf

        sReturn = sReturn & "ES.ActiveBook.ShowOkBtnOnCalendar = " & IIf(GetSettings("ShowOkBtnOnCalendar", 0) = 0, "false", "true") & ";" & vbCrLf

        sReturn = sReturn & "ES.ActiveBook.BtnSaveTitle = """ & toJsString(moBaseBook.BookProp.BtnSaveCaption) & """;" & vbCrLf

        sReturn = sReturn & "ES.ActiveBook.WiId = """ & toJsString(moBaseBook.BookProp.WiId) & """;" & vbCrLf
        sReturn = sReturn & "ES.ActiveBook.LoadingRows = " & mlLoadingRows & ";" & vbCrLf
        If moBaseBook.BookProp.IsReadOnly Then
            errWindow.innerScript(Me, sReturn, "JavaScript", "activebook", False, 0)
        Else
            Dim AcceptParam As String = moBaseBook.BookProp.Para
            Dim saveUrl As String

            ' The save URL is built from the original query string. For example,
            ' "repref=12&flag=E&k=9" becomes
            ' "repref1=12&flag=E&k1=9&wiId=<WiId>&k=<kk>&repref=<RtId>", so the book's own key and
            ' template id are the values that count. wiId is appended only when the query string
            ' lacks "&wiId=".
            If AcceptParam.IndexOf("&wiId=") < 0 Then AcceptParam = AcceptParam & "&wiId=" & moBaseBook.BookProp.WiId
            '参数k是由AcceptParam (保存菜单 和工具条中保存按钮 的执行的js)生成的
            '现在由KK迁就RtId
            If AcceptParam.IndexOf("&k=") > 0 Then
                AcceptParam = AcceptParam.Replace("&k=", "&k1=")
            End If
            AcceptParam = AcceptParam & "&k=" & moBaseBook.BookProp.kk
            If AcceptParam.IndexOf("repref=") >= 0 Then
                AcceptParam = AcceptParam.Replace("repref=", "repref1=")
            End If
            AcceptParam = AcceptParam & "&repref=" & moBaseBook.BookProp.RtId
            saveUrl = "../Appfunc/preSave.aspx?" & AcceptParam

            sReturn = sReturn & "ES.ActiveBook.saveUrl = """ & toJsString(saveUrl) & """;" & vbCrLf
            sReturn = sReturn & "ES.ActiveBook.taskName = """ & toJsString(moBaseBook.BookProp.wftName) & """;" & vbCrLf

            Dim oESRules As New ESCore.ESRulesClass
            Dim rulesStr As String = ""
            oESRules.conn(thisConn.m_state)
            ' Selects calculate rules for this template, limited to the workflow when wftId is
            ' positive, for a new-record or edit operation depending on IsNew. The collection is
            ' read 1-based, and the rule ids are joined with commas.
            Dim rules_filt As ESCore.CESType_FilterRule
            rules_filt.rtIds = moBaseBook.BookProp.RtId
            rules_filt.RuleType = RType.Calulate
            If moBaseBook.BookProp.wftId > 0 Then
                rules_filt.wftId = moBaseBook.BookProp.wftId
            End If
            rules_filt.Op = IIf(moBaseBook.BookProp.IsNew, ESCore.Enum_esRuleOp.esOpNew, ESCore.Enum_esRuleOp.esOpEdit)
            oESRules.setFilter(rules_filt)
            If oESRules.GetAll(False) Then
                Dim i As Integer
                For i = 1 To oESRules.Count
                    inc.pubfunc.f_appItemToList(oESRules.item(i).RuleId, rulesStr, ",")
                Next

            End If
            sReturn = sReturn & "ES.ActiveBook.rulesBeforeSave = """ & rulesStr & """;" & vbCrLf

            oESRules = Nothing
            '写入初始化缓存的大小
            Dim myBufSize As Integer = 50
            If Not ConfigurationManager.AppSettings("BufferSize") Is Nothing Then
                myBufSize = ConfigurationManager.AppSettings("BufferSize")
            End If
            sReturn = sReturn & "dirtyBuffer.bufferSize = " & myBufSize.ToString & ";" & vbCrLf
            Dim canFresh As Boolean = False
            ' Automatic tree refresh is enabled only when AutoRefreshWiTreeNode is exactly "1".
            canFresh = GetSettings("AutoRefreshWiTreeNode", "") = "1"
            sReturn = sReturn & "var canFresh =" & canFresh.ToString.ToLower & ";" & vbCrLf

            errWindow.innerScript(Me, sReturn, "JavaScript", "activebook", False, 0)
        End If

    End Sub

    ''' <summary>
    ''' 建立客户端cellmap hashtable
    ''' </summary>
    Private Sub forClient_makeCellMap()
        Dim iSheetIndex As Integer
        Dim oGrid As HtmlGenericControl
        Dim sStyleS As String
        Dim sStyleDisplay As String
        Dim iRowsDisplayed As Integer
        Dim iColsDisplayed As Integer
        Dim iRow As Integer
        Dim iCol As Integer

        Dim cellHash As Hashtable
        Dim cellAttHash As Hashtable
        Dim sLastCell As String
        Dim cellAttHash_temp As Hashtable
        Dim stBuilder As StringBuilder
        Dim iRowPrevious As Integer
        Dim iColPrevious As Integer

        For iSheetIndex = 0 To moBaseBook.moBkRoot.ChildNodes.Count - 1
            If PanelTotal.FindControl("Panel" & iSheetIndex.ToString) Is Nothing Then Continue For

            cellHash = New Hashtable
            oGrid = PanelTotal.FindControl("Panel" & iSheetIndex.ToString).FindControl("Grid" & iSheetIndex.ToString)
            iRowsDisplayed = oGrid.Controls.Count
            If iRowsDisplayed = 0 Then Continue For
            iColsDisplayed = oGrid.Controls(0).Controls.Count
            iRowPrevious = 0
            iColPrevious = 0
            sLastCell = ""
            For iRow = 0 To iRowsDisplayed - 1
                For iCol = 0 To iColsDisplayed - 1
                    sStyleS = CType(oGrid.Controls(iRow).Controls(iCol), HtmlGenericControl).Attributes("s")
                    sStyleDisplay = CType(oGrid.Controls(iRow).Controls(iCol), HtmlGenericControl).Style("display")
                    If sStyleDisplay Is Nothing Then sStyleDisplay = "block"
                    '隐藏的单元格跳过。
                    '普通单元格要作成。
                    If Not sStyleS Is Nothing And Not sStyleDisplay.Equals("none") AndAlso Integer.Parse(sStyleS) > -1 Then
                        cellAttHash = New Hashtable
                        cellAttHash.Add("p", iRowPrevious & ":" & iColPrevious)
                        cellAttHash.Add("n", iRow & ":" & iCol)
                        If Not CType(oGrid.Controls(iRow).Controls(iCol), HtmlGenericControl).Attributes("rowspan") Is Nothing Then
                            cellAttHash.Add("rs", Integer.Parse(CType(oGrid.Controls(iRow).Controls(iCol), HtmlGenericControl).Attributes("rowspan")))
                        End If
                        If Not CType(oGrid.Controls(iRow).Controls(iCol), HtmlGenericControl).Attributes("colspan") Is Nothing Then
                            cellAttHash.Add("cs", Integer.Parse(CType(oGrid.Controls(iRow).Controls(iCol), HtmlGenericControl).Attributes("colspan")))
                        End If

                        'pre cell
                        cellHash.Add(CType(iRow & ":" & iCol, String), cellAttHash)

                        ' The example cells 1:1, 1:2, 2:1 are linked as follows. 1:1 is first, so
                        ' it becomes sLastCell. 1:2 sets 1:1.n to "1:2", and 2:1 sets 1:2.n to
                        ' "2:1". After the loop, 1:1.p becomes "2:1" and 2:1.n becomes "1:1".
                        If cellHash.Count > 1 And iRowPrevious + iColPrevious > 0 Then
                            cellAttHash_temp = CType(cellHash(iRowPrevious & ":" & iColPrevious), Hashtable)
                            cellAttHash_temp("n") = CType(iRow & ":" & iCol, String)
                            cellHash(iRowPrevious & ":" & iColPrevious) = cellAttHash_temp
                        Else
                            sLastCell = iRow & ":" & iCol
                        End If

                        iRowPrevious = iRow
                        iColPrevious = iCol
                    End If

                Next
            Next

            If cellHash.ContainsKey(sLastCell) AndAlso cellHash.ContainsKey(iRowPrevious & ":" & iColPrevious) Then

                cellAttHash_temp = CType(cellHash(sLastCell), Hashtable)
                cellAttHash_temp("p") = iRowPrevious & ":" & iColPrevious
                cellHash(sLastCell) = cellAttHash_temp

                cellAttHash_temp = CType(cellHash(iRowPrevious & ":" & iColPrevious), Hashtable)
                cellAttHash_temp("n") = sLastCell
                cellHash(iRowPrevious & ":" & iColPrevious) = cellAttHash_temp
            End If

            ' Sheets with 1000 or more mapped cells send no map, so the client has no cellMap
            ' entry for them.
            If cellHash.Keys.Count < 1000 Then
                stBuilder = New StringBuilder
                stBuilder.Append("<SCRIPT LANGUAGE=javascript>")
                stBuilder.Append("addActiveBookProp(""cellMap" & iSheetIndex & """,""" & toJson(cellHash, True) & """);")
                stBuilder.Append("</SCRIPT>")

                Page.ClientScript.RegisterStartupScript(Me.GetType(), "clientcache_cellmap" & iSheetIndex, stBuilder.ToString)
            End If

        Next
    End Sub


    ''' <summary>
    ''' Finds formula cells in fm/rcs that have no deep attribute and marks them with deep and
    ''' step=1. Because the book is saved to the session later in PreRender, each cell is reported
    ''' once. The collected names start with a comma, which Substring(1) removes before they are
    ''' inserted into the message.
    ''' </summary>
    Private Sub getErrorFormula()
        If moBaseBook.moFsRoot Is Nothing OrElse moBaseBook.moFsRoot.ChildNodes.Count = 0 Then Exit Sub
        Dim oNodes As XmlNodeList
        Dim oNode As XmlElement
        Dim tmpStr As String = ""
        oNodes = moBaseBook.moFsRoot.SelectNodes("fm/rcs/rc[not(@deep)]")
        For Each oNode In oNodes
            oNode.SetAttribute("deep", editStyle.SumByM2)
            oNode.SetAttribute("step", 1)
            tmpStr = tmpStr & "," & CellCombiner(oNode.GetAttribute("r1"), oNode.GetAttribute("c1"))
        Next

        If oNodes.Count > 0 Then
            tmpStr = publicCls.rmFunc(mRm.GetString("S00418"), New String() {tmpStr.Substring(1)})
            errWindow.errDebug(Me, -2068, tmpStr, True)
        End If

    End Sub

    ''' <param name="fn">Excel中文件名,格式形如: rtId.ver,由rtId和ver(一个整数)用(.)分隔组成</param>
    ''' <param name="rtId">(用于返回)Excel的rtId</param>
    ''' <returns>Excel的ver</returns>
    Private Function getTmpVer_(ByVal fn As String, Optional ByRef rtId As String = "") As Long
        Dim sVer As String
        Dim iPos As Integer

        ' The split is at the last dot. "abc.3" returns 3 with rtId "abc", and "a.b.4" returns 4
        ' with rtId "a.b". "abc.", ".3" and "a.b" all return -1, and rtId is assigned only on
        ' success.
        iPos = fn.LastIndexOf(".")
        If iPos <= 0 Or iPos = fn.Length - 1 Then Return -1

        sVer = fn.Substring(iPos + 1)
        If Not IsNumeric(sVer) Then Return -1
        rtId = fn.Substring(0, iPos)
        Return CLng(sVer)

    End Function

    ''' <summary>
    ''' Deletes .css files whose last write is two or more calendar days back, that are not the
    ''' current book's file, and whose name parses as the current RtId with a lower version. With
    ''' RtId R1 at version 5, "R1.3.css" is deleted, while "R1.7.css" and "R2.1.css" are kept.
    ''' </summary>
    Private Sub deleteOldCssFile_(ByVal dirPath As String)
        Dim di As New IO.DirectoryInfo(dirPath)
        Dim aryFi As IO.FileInfo() = di.GetFiles()
        Dim fi As IO.FileInfo
        Dim fn As String, lv As Long, rt As String

        For Each fi In aryFi
            If DateDiff("d", fi.LastWriteTime, Now()) >= 2 Then
                fn = fi.Name
                If Len(fn) > 4 AndAlso fn.EndsWith(".css") Then
                    fn = Left(fn, fn.Length - 4)
                    '当前在编辑的Excel的文件
                    If fn <> moBaseBook.BookProp.fn Then
                        '是旧版的Excel文件
                        lv = getTmpVer_(fn, rt)
                        If lv >= 0 Then
                            If rt = moBaseBook.BookProp.RtId Then
                                If lv < moBaseBook.BookProp.version Then
                                    '满足删除条件,删除之
                                    fi.Delete()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 转换为可放入 JavaScript 字符串字面量中的文本
    ''' </summary>
    Private Shared Function toJsString(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Dim sb As New StringBuilder(s.Length)
        For Each ch As Char In s
            Dim code As Integer = AscW(ch)
            If code < 32 OrElse code = &H2028 OrElse code = &H2029 OrElse ch = "\"c OrElse ch = "'"c OrElse ch = """"c OrElse ch = "<"c OrElse ch = ">"c OrElse ch = "&"c Then
                sb.Append("\u").Append(code.ToString("x4"))
            Else
                sb.Append(ch)
            End If
        Next
        Return sb.ToString()
    End Function

    Private Function setMergeCells()
        Dim iRBegin As Long
        Dim iCBegin As Long
        Dim iREnd As Long
        Dim iCEnd As Long
        If iCEnd > iREnd Or iCBegin > iRBegin Then
        End If
    End Function

    ''' <summary>
    ''' Values for hidClickedBtnSave, which starts at notClicked (0) on the first request.
    ''' </summary>
    Public Enum clickedBtnSave
        notClicked
        clicked
    End Enum

End Class
