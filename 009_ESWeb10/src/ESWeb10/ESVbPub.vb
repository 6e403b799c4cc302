' Shared helpers for the web pages: building and tearing down a user's connection, checking books
' back in, reading a registry setting, and preparing grid column lists. login fills a connInfo and
' stores it in Session("conn"), and logout reads it back from there. logout checks in every book
' held in Session("bookDatas"), then ends the server session, then cancels the local connection.
' GetShowField reads the user's saved XML field list and falls back to per-type defaults,
' labelling each column. GetHiddenCols produces comma-separated column indexes that
' setGridHiddenCols then applies to a bound DataGrid.
Imports Microsoft.Win32
Imports Resources

Namespace ESWeb10
Public Class ESVbPub
    Public Const esById As Short = 1
    Public Const WiIsFist As String = "2"
    ''' <summary>
    '''  得到一个空的连接信息，目的：初始化连接信息
    ''' </summary>
    Public Shared Sub GetThisConn(ByRef thisconn As connInfo, _
    ByVal server As String, ByVal port As String, ByVal db As String)
        ' Only m_state is filled, with no user or password given. CInt throws if port is not
        ' numeric, and thisconn is ByRef so the assignment reaches the caller's variable.
        Dim ESAgent As New ESSa10.ESAgent
        thisconn.m_state = ESAgent.getConnState(server, CInt(port), Nothing, Nothing, db, ESCommon.CESEnum_AppNo.Excel)
        ESAgent = Nothing
    End Sub
    ''' <summary>
    ''' 注销
    ''' </summary>
    Public Shared Sub logout(ByRef page As ESBasePage)
        ' With no stored connection or no server session id there is nothing to close, so
        ' Session("conn") is left as it is.
        If (page.Session("conn") Is Nothing) Then Return
        Dim thisConn As connInfo = CType(page.Session("conn"), connInfo)
        If thisConn.m_state.sesId Is Nothing Then Return
        
        ' Books are checked in before TerminateSession because checkInBook connects through
        ' thisConn.m_state and needs the session still alive.
        If page.Session("bookDatas") Is Nothing = False Then
            Dim hs As Hashtable = CType(page.Session("bookDatas"), Hashtable)
            If hs.Count > 0 Then
                Dim de As System.Collections.IEnumerator = hs.GetEnumerator
                While de.MoveNext
                    ' Only the Hashtable values are used, and each one must be a BookData or the
                    ' cast throws.
                    Dim bookdata As BookData = CType(de.Current.Value, BookData)
                    checkInBook(thisConn, bookdata.thisBook)
                End While
            End If
        End If
        TerminateSession(thisConn)
        If Not thisConn.conn Is Nothing Then
            ' The local connection is cancelled and released only after the server-side work,
            ' since checkInBook also deletes rows through thisConn.conn.
            thisConn.conn.Cancel()
            thisConn.conn = Nothing
        End If
        page.Session("conn") = Nothing
    End Sub
    Public Shared Sub AddLog(ByRef thisConn As connInfo, ByVal funcName As String, ByVal desc As String)
        Dim esm As New ESCore.ESM
        ' A new ESM connection is opened from the current state on every call, so the caller must
        ' already be logged in.
        esm.connect(thisConn.m_state, Nothing, True)
        esm.AddLog(funcName, desc, ESCommon.CESEnum_AppNo.Excel, ESCommon.CESEnum_LogType.ltOperate)
        esm = Nothing
    End Sub
    ''' <summary>
    ''' 关闭会话
    ''' </summary>
    Public Shared Sub TerminateSession(ByRef thisConn As connInfo)
        ' A session with no id is treated as already ended.
        If thisConn.m_state.sesId Is Nothing Then Exit Sub
        Try
            Dim esm As New ESCore.ESM
            esm.connect(thisConn.m_state, Nothing, True)
            ' addLogOnLogout is the addLog flag that login stored, so a logout entry is written
            ' only when login also logged.
            If thisConn.addLogOnLogout Then
                esm.AddLog(res.S00290 & " - " & res.S00211, res.S00210, _
                       ESCommon.CESEnum_AppNo.Excel, ESCommon.CESEnum_LogType.ltOperate)
            End If
            ' Any exception from connecting, logging or terminating is swallowed here, so logout
            ' still goes on to cancel the connection and clear the session.
            esm.TerminateSession(thisConn.m_state.sesId)
            esm = Nothing
        Catch e As Exception

        End Try
    End Sub
    Public Shared Sub checkInBook(ByRef thisConn As connInfo, _
    ByRef thisBook As BookProp, Optional ByVal removeBookFromSession As Boolean = True)
        Dim wiid As String = ""
        Dim rcid As String = ""

        ' Read-only books keep both ids empty, so they skip the server check-in and only have
        ' their local rows removed.
        If thisBook.IsReadOnly = False Then
            wiid = thisBook.WiId
            rcid = thisBook.RcId
            If wiid Is Nothing Then wiid = ""
            If rcid Is Nothing Then rcid = ""
        End If
        ' Check-in and FreeOrdered run when either id is present, with the missing one passed as
        ' an empty string.
        If wiid.Length > 0 Or rcid.Length > 0 Then
            Dim esm As New ESCore.ESM
            esm.connect(thisConn.m_state, Nothing, True)
            If esm.CheckIn(rcid, wiid, Nothing, False) = False Then

            End If
            Dim stdautoid As New ESCore.ESStdAutoId
            stdautoid.conn(thisConn.m_state)
            stdautoid.FreeOrdered(rcid, wiid, thisConn.m_state.sesId, Nothing)
        End If
        ' Passing False releases the book on the server but keeps its local rows.
        If Not removeBookFromSession Then Return
        Try
            thisConn.conn.BeginTrans(Nothing)
            ' Five fixed table names are always cleared, and one or three more are added per table
            ' of the book. For example, a refData table with Id 5 adds ",T5_0,T5_1,T5_2", while
            ' any other style with Id 7 adds ",T7".
            Dim tabnamesCreate As String = "case_dd,case_dd_rf,case_dd_v,case_pic,case_link"
            Dim xltables As New ESCore.ESxlTables
            xltables.GetAll(thisBook.RtId, thisConn.conn)
            Dim num As Integer = xltables.Count
            For b As Integer = 1 To num
                If xltables.item(b).style = ESCore.CESEnum_TabStyle.estRefData Then
                    tabnamesCreate = tabnamesCreate & ",T" & xltables.item(b).Id & "_0"
                    tabnamesCreate = tabnamesCreate & ",T" & xltables.item(b).Id & "_1"
                    tabnamesCreate = tabnamesCreate & ",T" & xltables.item(b).Id & "_2"
                Else
                    tabnamesCreate = tabnamesCreate & ",T" & xltables.item(b).Id
                End If
            Next
            ' The deletes run inside the transaction opened above.
            f_delLocalTabBykk(tabnamesCreate, thisBook.kk, thisConn.conn)
        Catch ex As Exception
        Finally
            ' The Finally block commits whenever a transaction is open, even after an exception,
            ' so deletes that already ran are kept.
            If Not thisConn.conn Is Nothing Then
                If thisConn.conn.TransactionStackCounter > 0 Then
                    thisConn.conn.CommitTrans(Nothing)
                End If
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Each name in the comma list gets its own DELETE, matched on the kk column. Quotes in kk are
    ''' doubled so it stays one string literal, and the table names go into the SQL unchanged.
    ''' </summary>
    Private Shared Sub f_delLocalTabBykk(ByVal tabNames As String, ByVal kk As String, _
    ByRef conn As dhRichClient3.cConnection)
        ' An empty list returns before Split, so no DELETE is built for an empty name.
        If Len(tabNames) = 0 Then Exit Sub
        Dim tabs() As String = Split(tabNames, ",")
        For i As Integer = 0 To UBound(tabs)
            conn.Execute("delete from " & tabs(i) & " where kk='" & Replace(kk, "'", "''") & "'")
        Next
    End Sub
    ''' <summary>
    ''' 登录
    ''' </summary>
    Public Shared Sub login(ByRef thisConn As connInfo, ByVal addLog As Boolean, _
    ByRef page As System.Web.UI.Page, Optional ByVal path As String = "")
        Try
            ' Fields are filled in a fixed order: the account day is fetched from the server
            ' first, then the local database is created from path, and the login log is written
            ' last.
            thisConn.UserLoginName = thisConn.m_login.userLogin
            thisConn.connCount = 1
            thisConn.addLogOnLogout = addLog

            Dim esHome As New ESSa10.ESHome
            esHome.conn(thisConn.m_state)
            thisConn.AcctDay = esHome.acctDay
            thisConn.HasWorkFlow = True
            esHome = Nothing
            publicCls.ReturnStr(thisConn, page)
            ' One trailing backslash is trimmed for workDir, so "C:\data\" becomes "C:\data".
            ' NewDB still receives the untrimmed path.
            thisConn.m_state.workDir = IIf(path.EndsWith("\"), path.Substring(0, path.Length - 1), path)
            localDB.NewDB(thisConn, path)
            If addLog Then
                Dim esm As New ESCore.ESM
                esm.connect(thisConn.m_state, Nothing, True)
                esm.AddLog(res.S00290 & " - " & res.S00020, res.S00020, ESCommon.CESEnum_AppNo.Excel, ESCommon.CESEnum_LogType.ltOperate)
                esm = Nothing
            End If
        Catch e As Exception
            ' Rethrowing skips the Session assignment below, so a failed login leaves any earlier
            ' session value untouched.
            Throw
        End Try
        ' Runs only when every step above completed, so the session holds a fully filled connInfo.
        page.Session("conn") = thisConn
    End Sub

    Public Shared Function GetAgentUsers(ByRef thisConn As connInfo) As String
        Dim setAgent As New ESCore.ESAgentSet
        setAgent.conn(thisConn.m_state)
        Dim AgentUsers As String = ""
        ' The client list comes back through the ByRef second argument, and stays empty if the
        ' call sets nothing.
        setAgent.GetClients(thisConn.m_state.userId, AgentUsers)
        Return AgentUsers
    End Function

    Public Shared Function GetReg(ByVal name As String) As String
        Dim rtnstr As String = ""
        Try
            ' The key is opened read-only. A missing key or any exception gives an empty string,
            ' while a missing value name gives Nothing, because GetValue returns null for it.
            Dim reg1 As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Cynoren\Excel Server\2010", False)
            If reg1 IsNot Nothing Then
                rtnstr = reg1.GetValue(name)
                reg1.Close()
            End If
            reg1 = Nothing
        Catch ex As Exception
            rtnstr = ""
        End Try
        Return rtnstr
    End Function

    ''' <summary>
    ''' 获取表
    ''' </summary>
    <CLSCompliant(False)> _
    Public Shared Function getTabs_(ByVal page As System.Web.UI.Page, ByRef tabs As ESCore.ESxlTables, _
    ByRef thisConn As connInfo, _
    ByVal rtId As String, _
    Optional ByVal tId As Integer = 0) As Boolean
        Dim fil As New ESCore.CESType_FilterXlTable
        ' Only created tables that are not hidden are loaded.
        fil.createdOnly = True
        fil.excludeHidden = True
        tabs.connect(thisConn.m_state, Nothing)
        tabs.setFilter(fil)
        If Not tabs.GetAll(rtId, Nothing) Then
            ' vbObjectError is subtracted so the page sees the component's own error number, and
            ' the error is reported through errWindow.
            errWindow.errDebug(page, tabs.errNumber - vbObjectError, tabs.errDescription, True)
            Return False
        ElseIf rtId <> "" Then
            If tabs.Count > 0 Then
                If Not tabs.setUserAuthData(rtId, thisConn.m_state.userId, tId, True) Then
                    errWindow.errDebug(page, tabs.errNumber - vbObjectError, tabs.errDescription, True)
                    Return False
                End If
            End If
        End If
        Return True
    End Function

    '获取客户设置的显示列权限
    Public Shared Function GetShowField(ByRef page As System.Web.UI.Page, ByRef thisConn As connInfo, ByVal sType As String) As String
        Dim xmlnode As System.Xml.XmlElement
        Dim xmlnodeRoot As System.Xml.XmlElement
        Dim esU As New ESSa10.ESUser
        Dim xmlDoc As New System.Xml.XmlDocument
        ' A null resolver stops the stored XML from loading any external resource while it is
        ' parsed.
        xmlDoc.XmlResolver = Nothing
        esU.conn(thisConn.m_state)
        Dim sReturn As String = esU.GetShowField(thisConn.m_state.userId)
        If esU.errNumber <> 0 Then
            errWindow.errDebug(page, esU.errNumber - vbObjectError, esU.errDescription, True)
            Return ""
        End If
        If sReturn = "" Then
            ' With no saved settings, a bare "fields" root has no children, so the lookup below
            ' fails and the defaults for sType are used.
            xmlnodeRoot = xmlDoc.CreateElement("fields")
        Else
            xmlDoc.LoadXml(sReturn)
            xmlnodeRoot = CType(xmlDoc.DocumentElement, System.Xml.XmlElement)
        End If
        ' sType is put directly into the XPath. For example, "works" selects the field element
        ' whose name attribute is "works".
        xmlnode = CType(xmlnodeRoot.SelectSingleNode("field[@name='" & sType & "']"), System.Xml.XmlElement)
        If xmlnode Is Nothing Then
            ' The default fragment replaces the document contents, and its root is returned with
            ' labels already set.
            xmlDoc.LoadXml(SetDefaultCol(page.Application("RM"), sType, True))
            xmlnode = xmlDoc.DocumentElement
        Else
            ReplaceCol(page.Application("RM"), xmlnode)
        End If
        Return xmlnode.OuterXml
    End Function

    '加列标题
    Private Shared Sub ReplaceCol(ByRef mRm As System.Resources.ResourceManager, ByRef Node As System.Xml.XmlElement)
        Dim Child As System.Xml.XmlElement
        ' Each child must be an element, because For Each casts every child node to XmlElement.
        For Each Child In Node.ChildNodes
            Child.SetAttribute("fldName", GetColName(mRm, Child.InnerText))
        Next
    End Sub

    Private Shared Function GetColName(ByRef mRm As System.Resources.ResourceManager, _
    ByVal col As String) As String
        ' Both sides are upper-cased, so the match ignores case. Some labels are fixed strings and
        ' others come from res. Unknown names get an empty label.
        Select Case col.ToUpper
            Case "datatable".ToUpper
                Return "数据表"
            Case "lockstate".ToUpper
                Return "锁状态"
            Case "lstFillerName".ToUpper
                Return "最后修改"
            Case "fillDate".ToUpper
                Return "填报时间"
            Case "FillUserName".ToUpper
                Return "填报人"
            Case "FillDeptName".ToUpper
                Return "填报部门"
            Case "rcDesc".ToUpper
                Return "说明"
            Case "printTime".ToUpper
                Return "打印时间"
            Case "lstFillDate".ToUpper
                Return "最后修改时间"
            Case "replacerName_lstFill".ToUpper
                Return "代理人"
            Case "tName".ToUpper
                Return res.S00048
            Case "CreByName".ToUpper
                Return res.S00050
            Case "CreDate".ToUpper
                Return res.S00051
            Case "wiDesc".ToUpper
                Return res.S00091
            Case "dlDate".ToUpper
                Return res.S00052
            Case "ComDate".ToUpper
                Return res.S00092
            Case "ComByName_A".ToUpper
                Return "代理人"
            Case Else
                Return ""
        End Select
    End Function
    '获取客户设置的显示列权限-----完
    Private Shared Function SetDefaultCol(ByRef mRm As System.Resources.ResourceManager, _
            ByVal sType As String, _
            ByVal bName As Boolean) As String
        Dim i As Long
        Dim k As Long
        Dim xmlnodeRoot As System.Xml.XmlElement
        Dim Child As System.Xml.XmlElement
        Dim xmlDoc As New System.Xml.XmlDocument
        Dim CompStr As String
        Dim arrTmp() As String
        CompStr = GetDefaultCol(sType)
        arrTmp = Split(CompStr, ",")
        k = UBound(arrTmp)

        ' The result has the same shape as a saved entry. For "report" it is a field element named
        ' "report" with two c children, lockstate and datatable, each carrying its fldName label
        ' when bName is True.
        xmlnodeRoot = xmlDoc.CreateElement("field")
        xmlnodeRoot.SetAttribute("name", sType)
        For i = 0 To k
            Child = xmlDoc.CreateElement("c")
            Child.InnerText = arrTmp(i)
            If bName Then Child.SetAttribute("fldName", GetColName(mRm, arrTmp(i)))
            xmlnodeRoot.AppendChild(Child)
        Next
        If IsArray(arrTmp) Then
            arrTmp = Nothing
        End If
        Return xmlnodeRoot.OuterXml
    End Function
    Private Shared Function GetDefaultCol(ByVal sType As String) As String
        Dim sDefaultCol As String = ""
        ' Matching here is case-sensitive, and an unrecognised sType yields an empty column list.
        Select Case sType
            Case "report"
                sDefaultCol = "lockstate,datatable"
            Case "works"
                sDefaultCol = "tName,CreByName,CreDate,wiDesc,dlDate,ComDate,ComByName_A"
            Case "work"
                sDefaultCol = "CreByName,CreDate,ComDate,datatable"
            Case "workings"
                sDefaultCol = "tName,CreByName,CreDate,wiDesc,dlDate"
            Case "working"
                sDefaultCol = "CreByName,CreDate,dlDate,datatable"
        End Select
        Return sDefaultCol
    End Function
    ''' <summary>
    '''   获取隐藏的列
    ''' </summary>
    ''' <remarks>
    '''   rtnValue as string
    '''   thisColIndex as colIndex
    '''   hiddenCols as string
    '''   isFstTab as bool
    '''   recordNum as long。当recordNum为0时，返回recordset的实际recordCount
    ''' </remarks>
    <CLSCompliant(False)> _
    Public Shared Function GetHiddenCols(ByRef rs As ESCommon.IRecordset, _
    ByRef thisColIndex As colIndex, _
    Optional ByVal hiddenCols As String = "", Optional ByVal isFstTab As Boolean = True, _
    Optional ByRef recordNum As Long = 0) As String
        Dim colname As String
        Dim i As Integer
        Dim rtnValue As String = ""
        Dim bAddToList As Boolean
        ' Underscore columns are always put in the returned list, and on the first tab their
        ' positions are also recorded in thisColIndex. Any other column is listed only if its name
        ' appears in hiddenCols. For example, fields "_rcid,name,amount" with hiddenCols "amount"
        ' list indexes 0 and 2.
        For i = 0 To rs.FieldCount - 1
            colname = rs.FieldName(i)
            bAddToList = True
            Select Case colname.ToLower
                Case "_rcid"
                    If isFstTab Then thisColIndex.rcId = i
                Case "_lstfiller"
                    If isFstTab Then thisColIndex.lstFiller = i
                Case "_wiid"
                    If isFstTab Then thisColIndex.wiId = i
                Case "_lockstate"
                    If isFstTab Then thisColIndex.lockState = i
                Case "_dldate"
                    If isFstTab Then thisColIndex.dlDate = i
                Case "_state1"
                    If isFstTab Then thisColIndex.state1 = i
                Case "_upd"
                    If isFstTab Then thisColIndex.canUpdate = i
                Case "_del"
                    If isFstTab Then thisColIndex.CanDelete = i
                Case "_exp"
                    If isFstTab Then thisColIndex.canExport = i
                Case "_prt"
                    If isFstTab Then thisColIndex.canPrint = i
                Case "_first"
                    If isFstTab Then thisColIndex.isFirst = i
                Case "_noticestate"
                    If isFstTab Then thisColIndex.noticeState = i
                Case "_rownum", "_credate"
                Case "_comdate"
                Case "_rn", "_cn"
                Case "_count"   '分组
                    ' A grouped result carries its total in the first row of _count, and that
                    ' value takes precedence over RowCount.
                    recordNum = rs.Fields(i, 0)
                Case Else
                    If Not inc.pubfunc.f_itemExists(colname, hiddenCols, ",") Then
                        bAddToList = False
                    End If
            End Select
            If bAddToList Then inc.pubfunc.f_appItemToList(i, rtnValue, ",", False)
        Next
        ' A recordNum still zero, whether passed in as zero or set to zero by _count, is replaced
        ' by the recordset's row count when it has rows.
        If recordNum = 0 Then
            If Not rs.EOF Then recordNum = rs.RowCount
        End If

        Return rtnValue
    End Function
    Public Shared Sub setGridHiddenCols(ByVal g As System.Web.UI.WebControls.DataGrid, _
    ByVal hiddenCols As String, Optional ByVal fixCols As Integer = 0)
        Dim i, k As Integer
        Dim r As System.Web.UI.WebControls.TableRow
        ' A grid that has not been bound has no child table, so nothing is hidden.
        If g.Controls.Count = 0 Then Exit Sub
        k = fixCols
        ' By default the declared columns are skipped, so recordset index 0 maps to the first cell
        ' after them. For example, with fixCols 2 and hiddenCols "0,2", cells 2 and 4 of every row
        ' are hidden.
        If k = 0 Then k = g.Columns.Count

        For Each r In g.Controls.Item(0).Controls
            'r is header or itemsRow
            For i = k To r.Cells.Count - 1
                If inc.pubfunc.f_itemExists(i - k, hiddenCols, ",") Then
                    r.Cells(i).Visible = False
                End If
            Next
        Next
    End Sub
    Public Shared Function GetOp(ByVal opTxt As String, ByRef mRm As System.Resources.ResourceManager) As ESWeb10.CESEnum_CompOp
        ' Symbol operators match literally, and word operators match the localized res strings.
        ' Text that matches nothing falls off the end and returns the enum's default value.
        Select Case opTxt
            Case "="
                Return CESEnum_CompOp.opEqual
            Case "<>"
                Return CESEnum_CompOp.opNotEqual
            Case ">"
                Return CESEnum_CompOp.opGT
            Case ">="
                Return CESEnum_CompOp.opGE
            Case "<"
                Return CESEnum_CompOp.opLT
            Case "<="
                Return CESEnum_CompOp.opLE
            Case res.S00287
                Return CESEnum_CompOp.opBetween
            Case res.S00073
                Return CESEnum_CompOp.opLike
            Case res.S00285
                Return CESEnum_CompOp.opNotNull
            Case res.S00286
                Return CESEnum_CompOp.opNull
        End Select
    End Function
End Class
End Namespace
