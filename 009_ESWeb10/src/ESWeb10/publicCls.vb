Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Text
Imports System.Configuration
Imports System.Xml
Imports ESSa10
Imports System.Data
Imports System.Net
Imports System.Resources
Imports ESWeb10.inc

Namespace ESWeb10
''' <summary>
''' Shared helpers for the web pages. The class holds no fields of its own. The only state it
''' touches is the page's Session and Application, under keys such as "bookDatas", "conn", "dowi",
''' "DoWiCond", "grpFilter" and "GridStyleStructure".
''' </summary>
Public Class publicCls

    ''' <summary>
    ''' Reads appSettings by key. A key that is present wins, even when its value is empty. When the
    ''' key is absent, the result is defaultV if one was given, otherwise the empty string. For
    ''' example, an absent key called with defaultV 5 returns 5.
    ''' </summary>
    Public Shared Function GetSettings(ByVal name As String, Optional ByVal defaultV As Object = Nothing) As Object
        If ConfigurationManager.AppSettings(name) IsNot Nothing Then
            Return ConfigurationManager.AppSettings(name)
        ElseIf defaultV IsNot Nothing Then
            Return defaultV
        Else
            Return ""
        End If
    End Function


    Public Shared Sub HideTr(ByRef tr As System.Web.UI.HtmlControls.HtmlTableRow)
        ' The inline style is cleared first so that an earlier display value cannot survive. Every
        ' other inline style on the row is lost along with it.
        tr.Style.Clear()
        tr.Style.Add("display", "none")
    End Sub

    ''' <summary>
    ''' Each comma-separated entry of funcList has the form
    ''' "text:command[:argument[:script[:language]]]" and becomes one LinkButton in its own centred
    ''' cell of width w. Every entry needs at least two parts, because splitVar1Y(1) is read
    ''' unconditionally.
    ''' </summary>
    Public Shared Sub funcBanner(ByVal funcList As String, ByVal bgColor As String, ByVal fontColor As String, ByVal w As Integer, ByRef tr As TableRow, ByVal hand As CommandEventHandler)
        Dim tdY, tdN, tdC, arrFuc, siTmp, tmpV As String
        Dim splitVarY As Array, splitVarTmpY As Int32
        Dim linkBtn As LinkButton
        Dim splitVar1Y As Array
        Dim i, iSiz, ix As Int32
        Dim cmdSrt As String
        Dim td1 As TableCell
        ' The row is emptied before the empty-list check, so an empty funcList leaves a row with
        ' no cells.
        tr.Controls.Clear()
        If IsDBNull(funcList) = True Or funcList = "" Then
            Exit Sub
        End If
        splitVarY = Split(funcList, ",")
        For i = 0 To splitVarY.GetUpperBound(0)
            splitVar1Y = Split(splitVarY(i), ":")
            iSiz = splitVar1Y.Length
            linkBtn = New LinkButton
            With linkBtn
                ' The loop index is part of the ID, so two entries with the same command still get
                ' distinct IDs, for example "save_0" and "save_3".
                .ID = splitVar1Y(1) & "_" & i
                .Text = splitVar1Y(0)
                .ForeColor = Color.FromName(fontColor)
                .CommandName = splitVar1Y(1)
            End With
            If iSiz >= 3 Then
                linkBtn.CommandArgument = splitVar1Y(2)
            End If

            ' A script part "check()" with no language part gives "return check();", so a false
            ' result from the script cancels the postback. When the fifth part is "vbscript" (in
            ' any case), the return is dropped and the result is just "check();". A blank script
            ' part gives no onclick at all.
            cmdSrt = ""
            If iSiz >= 4 Then
                If splitVar1Y(3).ToString.Trim <> "" Then
                    cmdSrt = "return " & splitVar1Y(3) & ";"

                End If
                If iSiz >= 5 Then
                    If String.Compare(splitVar1Y(4), "vbscript", True) = 0 And splitVar1Y(3).ToString.Trim <> "" Then
                        cmdSrt = splitVar1Y(3) & ";"
                    End If
                End If
            End If
            If cmdSrt.Trim = "" Then
            Else
                ' With a fifth part, the language is written after "javascript:". The entry
                ' "Save:save::check():vbscript" therefore yields "javascript:vbscript:check();".
                If iSiz >= 5 Then
                    linkBtn.Attributes.Add("onclick", "javascript:" & splitVar1Y(4) & ":" & cmdSrt)
                Else
                    linkBtn.Attributes.Add("onclick", "javascript:" & cmdSrt)
                End If
            End If
            ' Every button shares the one handler, which has to tell them apart by CommandName and
            ' CommandArgument.
            AddHandler linkBtn.Command, hand
            td1 = New TableCell
            With td1
                .Width = Unit.Pixel(w)
                .HorizontalAlign = HorizontalAlign.Center
                .Controls.Add(linkBtn)
            End With
            tr.Cells.Add(td1)
        Next
        ' One extra empty cell follows the buttons; it takes up the rest of the row's width.
        td1 = New TableCell
        tr.Cells.Add(td1)
        tr.BackColor = Color.FromName(bgColor)
    End Sub

    ''' <summary>
    ''' Binds the list to a query result. Column 0 is the value. The text comes from column 1 only
    ''' when there are exactly two columns. The sort uses column sortColumn when there is more than
    ''' one column, otherwise column 0. On any exception the list is replaced by a single
    ''' empty-valued item carrying the error message, and the error is reported through errWindow.
    ''' </summary>
    Public Shared Sub CreateDropList(ByRef objDropDownList As DropDownList, ByVal connString As String, ByVal selectCommandText As String, Optional ByVal defaultVal As String = "", Optional ByVal sortColumn As Integer = 1, Optional ByVal sortTypeValue As SortType = SortType.Asc)
        Dim rm As ResourceManager = objDropDownList.Page.Application("RM")
        Dim objSqlDataAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataView As DataView, objTable As DataTable
        Dim sortColumnStr As String, objDataRow As DataRow, ex As Exception
        Dim objItem As ListItem
        Try
            objSqlDataAdapter = New SqlDataAdapter(selectCommandText, connString)
            objDataSet = New DataSet
            objSqlDataAdapter.Fill(objDataSet, "selectTable")
            objTable = New DataTable ' of column
            objTable = objDataSet.Tables("selectTable")
            ' An empty result gets a placeholder row, with an empty value and a message text when
            ' a second column exists, so the list never binds to nothing.
            If objTable.Rows.Count = 0 Then
                objDataRow = objTable.NewRow
                With objDataRow
                    .Item(0) = ""
                    If objTable.Columns.Count > 1 Then
                        .Item(1) = Resources.res.S00061
                    End If
                End With
                objTable.Rows.Add(objDataRow)
            End If
            objDataView = New DataView(objTable)
            ' The sort string is the column caption plus a direction. Sorting by a column named
            ' Name in descending order gives "Name desc".
            If sortTypeValue <> SortType.NoSort Then
                If objTable.Columns.Count > 1 Then
                    sortColumnStr = objTable.Columns(sortColumn).Caption
                Else
                    sortColumnStr = objTable.Columns(0).Caption
                End If
                If sortTypeValue = SortType.Desc Then
                    sortColumnStr = sortColumnStr & " desc"
                ElseIf sortTypeValue = SortType.Asc Then
                    sortColumnStr = sortColumnStr & " asc"
                End If
                objDataView.Sort = sortColumnStr
            End If
            With objDropDownList
                .DataSource = objDataView
                ' With three or more columns, the text stays on column 0 even though the sort may
                ' use column 1.
                .DataValueField = objTable.Columns(0).Caption
                .DataTextField = .DataValueField
                If objTable.Columns.Count = 2 Then
                    .DataTextField = objTable.Columns(1).Caption
                End If
                .DataBind()
            End With
            ' A Nothing default becomes "". The following call then looks for an item whose value
            ' is empty, such as the placeholder row. When no such item exists, the selection that
            ' DataBind left in place stays.
            If defaultVal Is Nothing Then
                defaultVal = ""
            End If
            SetDropListValue(objDropDownList, defaultVal)
        Catch ex
            objDropDownList.Items.Clear()
            objItem = New ListItem
            With objItem
                .Value = ""
                .Text = Resources.res.S00062
            End With
            objDropDownList.Items.Add(objItem)
            errWindow.errDebug(objDropDownList.Page, -518, rmFunc(Resources.res.S00063, objDropDownList.ID.ToString, ex.Message, selectCommandText), True)
        End Try
    End Sub
    ''' <summary>
    ''' Selects an item and returns 1, or returns -1 when nothing matches or an error occurs. The
    ''' text is searched only when sVal is still the "[noVal]" marker. A real value that is not
    ''' found does not fall back to the text.
    ''' </summary>
    Public Shared Function SetDropListValue(ByRef objDropDownList As DropDownList, Optional ByVal sVal As String = "[noVal]", Optional ByVal sText As String = "[noText]") As Integer
        Dim objItem As ListItem
        Dim rm As ResourceManager = objDropDownList.Page.Application("RM")
        Dim ex As Exception
        Try
            If sVal Is Nothing Then
                sVal = "[noVal]"
            End If
            If sText Is Nothing Then
                sText = "[noText]"
            End If
            ' The value is trimmed both for the marker test and for the search. The text is
            ' trimmed only for the search.
            If String.Compare(sVal.Trim, "[noVal]") <> 0 Then
                objItem = objDropDownList.Items.FindByValue(sVal.Trim)
                If objItem Is Nothing = False Then
                    ' Clearing the selection first keeps a DropDownList from having two selected
                    ' items, which it refuses to render.
                    objDropDownList.SelectedIndex = -1
                    objItem.Selected = True
                    Return 1
                End If
            ElseIf String.Compare(sText, "[noText]") <> 0 Then
                objItem = objDropDownList.Items.FindByText(sText.Trim)
                If objItem Is Nothing = False Then
                    objDropDownList.SelectedIndex = -1
                    objItem.Selected = True
                    Return 1
                End If
            End If
            Return -1
        Catch ex
            errWindow.errDebug(objDropDownList.Page, -191, rmFunc(Resources.res.S00064, objDropDownList.ID.ToString, ex.Message), True)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Fills the list from "value:text" entries separated by commas. A part with no colon is used
    ''' as both value and text, and entries with more than one colon are not added. For "1:Yes,0:No"
    ''' with default "0", the items are Yes and No and index 1 is selected. When nothing matches,
    ''' index 0 is selected. When several entries match, the last one wins.
    ''' </summary>
    Public Shared Sub CreateDropListBydef(ByRef objDropDownList As DropDownList, ByVal strItemList As String, Optional ByVal defaultVal As String = "")
        Dim rm As ResourceManager = objDropDownList.Page.Application("RM")
        Dim arr As String()
        Dim strTemp As String(), index As Integer, inDef As Integer
        Dim objItem As ListItem
        Dim ex As Exception
        Try
            objDropDownList.Items.Clear()
            inDef = 0
            arr = Split(strItemList, ",")
            For index = 0 To arr.Length - 1
                strTemp = Split(arr(index), ":")
                If strTemp.Length = 2 Then
                    objItem = New ListItem
                    With objItem
                        .Value = strTemp(0)
                        .Text = strTemp(1)
                    End With
                    objDropDownList.Items.Add(objItem)
                ElseIf strTemp.Length = 1 Then
                    objDropDownList.Items.Add(strTemp(0))
                End If
                If String.Compare(strTemp(0).Trim, defaultVal.Trim) = 0 Then
                    inDef = index
                End If
            Next
            objDropDownList.SelectedIndex = inDef
        Catch ex
            objDropDownList.Items.Clear()
            objItem = New ListItem
            With objItem
                .Value = ""
                .Text = Resources.res.S00062
            End With
            objDropDownList.Items.Add(objItem)
            errWindow.errDebug(objDropDownList.Page, -607, rmFunc(Resources.res.S00065, objDropDownList.ID.ToString, ex.Message, strItemList), True)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the grid's sorted column by appending "(D)" or "(A)" to its header, after stripping
    ''' any earlier mark. strSortField must look like "Price desc". The field name is the text
    ''' before its first space.
    ''' </summary>
    Public Shared Sub setGridHeaderText(ByRef dbGrid As DataGrid, ByVal strSortField As String)
        Dim ic, iCount1, iColCount As Int32
        Dim lhText, fldName, sortText As String
        Dim ex As Exception
        Try

            strSortField = strSortField.Trim
            If strSortField = "" Then Exit Sub
            If dbGrid.AllowSorting = False Then Exit Sub
            ' The check is case-insensitive and needs " desc" or " asc" anywhere in the string.
            ' Otherwise nothing changes.
            If (strSortField.ToLower.IndexOf(" desc") = -1 And strSortField.ToLower.IndexOf(" asc") = -1) Then Exit Sub
            fldName = strSortField.Substring(0, strSortField.IndexOf(" "))
            If strSortField.ToLower.IndexOf(" desc") > -1 Then
                sortText = "(D)"
            ElseIf strSortField.ToLower.IndexOf(" asc") > -1 Then
                sortText = "(A)"
            Else
                Exit Sub
            End If
            ' Declared columns are matched by SortExpression, ignoring case. Their headers are
            ' rewritten and then the grid is bound again so the new header text renders.
            If dbGrid.AutoGenerateColumns = False Then
                iColCount = dbGrid.Columns.Count
                For ic = 0 To iColCount - 1
                    lhText = dbGrid.Columns(ic).HeaderText.Trim
                    If lhText = "" Then
                        Continue For
                    End If
                    ' A trailing "(D)" or "(A)" is removed, turning "Price(A)" into "Price". The
                    ' length test also matters for headers of one or two characters, where
                    ' LastIndexOf returns -1 and that equals Length - 3.
                    If ((lhText.LastIndexOf("(D)") = lhText.Length - 3) Or (lhText.LastIndexOf("(A)") = lhText.Length - 3)) And lhText.Length > 3 Then
                        dbGrid.Columns(ic).HeaderText = lhText.Substring(0, lhText.Length - 3)
                    End If
                    If String.Compare(dbGrid.Columns(ic).SortExpression, fldName, True) = 0 Then
                        dbGrid.Columns(ic).HeaderText = dbGrid.Columns(ic).HeaderText & sortText
                    End If
                Next
                ' The Finally block binds again whatever happens, so a successful first bind is
                ' followed by a second one. The catch only moves CurrentPageIndex to the last page
                ' when the exception's ErrorCode equals the compared value, so that the second
                ' bind runs on that page.
                Try
                    dbGrid.DataBind()
                Catch htp As HttpException
                    If htp.ErrorCode = "-2147467259 " Then
                        dbGrid.CurrentPageIndex = dbGrid.PageCount - 1
                    End If
                Finally
                    dbGrid.DataBind()
                End Try
            Else
                Dim tr As New TableRow
                If dbGrid.AllowPaging = False Then
                    tr = dbGrid.Controls(0).Controls(0)
                Else
                    tr = dbGrid.Controls(0).Controls(1)
                End If
                iCount1 = tr.Cells.Count
                For ic = 0 To iCount1 - 1
                    If tr.Cells(ic).Controls.Count > 0 Then
                        ' Only cells whose first control's type name is LinkButton or
                        ' DataGridLinkButton, in any case, are treated as sortable headers.
                        If String.Compare(tr.Cells(ic).Controls(0).GetType.Name, "linkbutton", True) = 0 Or String.Compare(tr.Cells(ic).Controls(0).GetType.Name, "datagridlinkbutton", True) = 0 Then
                            lhText = CType(tr.Cells(ic).Controls(0), LinkButton).Text.Trim
                            If lhText = "" Then Continue For
                            If ((lhText.LastIndexOf("(D)") = lhText.Length - 3) Or (lhText.LastIndexOf("(A)") = lhText.Length - 3)) And lhText.Length > 3 Then
                                CType(tr.Cells(ic).Controls(0), LinkButton).Text = lhText.Substring(0, lhText.Length - 3)
                            End If
                            ' The comparison uses the text read at the top of this iteration,
                            ' ignoring case, against the field name.
                            If String.Compare(lhText, fldName, True) = 0 Then
                                CType(tr.Cells(ic).Controls(0), LinkButton).Text = lhText & sortText
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex
            errWindow.errDebug(dbGrid.Page, -4001, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Disables a panel's direct children whose lower-case type name is in the pipe-delimited list.
    ''' HtmlInputText gets Disabled; the others get Enabled = False through late binding. The pipes
    ''' around each name stop partial matches, such as "text" inside "textbox". Nested Panels are
    ''' handled recursively, but other containers are not entered.
    ''' </summary>
    Public Shared Sub setPanelDisabled(ByRef pal As Panel)
        Dim sType As String = "|dropdownlist|textbox|radiobutton|htmlinputtext|datagrid|"
        Dim obj As Object, sT As String
        For Each obj In pal.Controls
            sT = obj.GetType.Name.ToLower
            If sType.IndexOf("|" + sT + "|") <> -1 Then
                If sT = "htmlinputtext" Then
                    obj.Disabled = True
                Else
                    obj.enabled = False
                End If
            End If
            If sT = "panel" Then
                setPanelDisabled(obj)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Replaces each "@" from left to right with the next parameter in square brackets. "Grid @
    ''' failed: @" with "g1" and "timeout" gives "Grid [g1] failed: [timeout]". Extra parameters are
    ''' ignored, and surplus "@" signs stay. Each search starts again from the beginning, so an "@"
    ''' inside an inserted parameter is the next one replaced.
    ''' </summary>
    Public Shared Function rmFunc(ByVal s As String, ByVal ParamArray Params As String()) As String
        Dim i As Integer, n As Integer, p As Integer
        If IsArray(Params) = True Then
            n = UBound(Params)
            For i = 0 To n
                p = InStr(1, s, "@")
                If p > 0 Then
                    s = Mid(s, 1, p - 1) & "[" & Params(i) & "]" & Mid(s, p + 1)
                Else
                    Exit For
                End If
            Next
        End If
        Return s
    End Function
    ''' <summary>
    ''' Works the same as rmFunc but wraps each parameter in angle brackets, so "Hi @" with "x"
    ''' gives "Hi &lt;x&gt;".
    ''' </summary>
    Public Shared Function rmFunc1(ByVal s As String, ByVal ParamArray Params As String()) As String
        Dim i As Integer, n As Integer, p As Integer
        If IsArray(Params) = True Then
            n = UBound(Params)
            For i = 0 To n
                p = InStr(1, s, "@")
                If p > 0 Then
                    s = Mid(s, 1, p - 1) & "<" & Params(i) & ">" & Mid(s, p + 1)
                Else
                    Exit For
                End If
            Next
        End If
        Return s
    End Function
    ''' <summary>
    ''' Selects the text elements of cells whose fld has baseType 3. For each, a numeric value
    ''' attribute is turned into a date through PubWeb.numToDate and shown as the text. Returns
    ''' False only when no such cell exists.
    ''' </summary>
    Public Shared Function setDateByValue(ByRef bookRoot As XmlElement) As Boolean
        Dim nList As XmlNodeList = bookRoot.SelectNodes("sheet/table/cell/text[../fld/@baseType='3']")
        If nList.Count = 0 Then Return False
        Dim node As XmlNode, sDate As String
        Dim s As String
        For Each node In nList
            sDate = ""
            If node.Attributes.Item("value") Is Nothing = False Then
                s = node.Attributes.Item("value").Value
                ' A non-numeric value leaves sDate empty, IsDate fails, and the text is left
                ' unchanged.
                If IsNumeric(s) Then
                    sDate = PubWeb.numToDate(s)
                End If
                If IsDate(sDate) Then
                    node.InnerText = CDate(sDate)
                End If
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' The reverse of setDateByValue: date text is converted through PubWeb.dateToNum into the
    ''' value attribute, which is created when missing. The text itself is not changed, and empty or
    ''' non-date text is skipped.
    ''' </summary>
    Public Shared Function setValueByDate(ByRef bookRoot As XmlElement) As Boolean
        Dim nList As XmlNodeList = bookRoot.SelectNodes("sheet/table/cell/text[../fld/@baseType='3']")
        If nList.Count = 0 Then Return False
        Dim el As XmlElement
        Dim sDate As String
        Dim iVal As Double
        For Each el In nList
            sDate = el.InnerText
            If sDate <> "" Then
                If IsDate(sDate) Then
                    iVal = PubWeb.dateToNum(sDate)
                    If el.Attributes.Item("value") Is Nothing = False Then
                        el.Attributes.Item("value").Value = iVal
                    Else
                        el.SetAttribute("value", iVal)
                    End If
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' For cells whose fld has baseType 1, the numeric value attribute is shown as text with group
    ''' separators and up to four decimals, so 1234567.5 is shown as "1,234,567.5". Separators
    ''' follow the current culture.
    ''' </summary>
    Public Shared Function AddComma(ByRef bookRoot As XmlElement) As Boolean
        Dim nList As XmlNodeList, node As XmlNode
        Dim iVale As String, numStr As String
        nList = bookRoot.SelectNodes("sheet/table/cell/text[../fld/@baseType='1']")
        If nList.Count = 0 Then Return False
        For Each node In nList
            ' The pass stops at the first element that has no value attribute and returns False.
            ' Elements before it keep their new text; later ones are not touched.
            If node.Attributes.Item("value") Is Nothing Then
                Return False
            End If
            iVale = node.Attributes.Item("value").Value
            If IsNumeric(iVale) Then
                numStr = Format(CDbl(iVale), "###,###,###,###,###.####")
                node.InnerText = numStr
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' The reverse of AddComma. CDbl reads the displayed text, group separators included, and the
    ''' plain number is written back to both the value attribute and the text. "1,234.5" becomes
    ''' "1234.5".
    ''' </summary>
    Public Shared Function RemoveComma(ByRef bookRoot As XmlElement) As Boolean
        Dim nList As XmlNodeList = bookRoot.SelectNodes("sheet/table/cell/text[../fld/@baseType='1']")
        If nList.Count = 0 Then Return False
        Dim xEl As XmlElement
        Dim ns, nsval As String, iVal As Double
        For Each xEl In nList
            ns = xEl.InnerText
            If IsNumeric(ns) Then
                iVal = CDbl(ns)
                nsval = CStr(iVal)
                If xEl.Attributes.Item("value") Is Nothing = False Then
                    xEl.Attributes.Item("value").Value = nsval
                Else
                    xEl.SetAttribute("value", nsval)
                End If
                xEl.InnerText = nsval
            End If

        Next
        Return True
    End Function

    ''' <summary>
    ''' Splits a "field direction" sort string through the ByRef parameters: 1 means asc and 2 means
    ''' desc. An empty string resets both to "" and 0. Any other string without a direction leaves
    ''' both untouched.
    ''' </summary>
    Public Shared Function getOrderInfo(ByVal sSort As String, ByRef sOrdByFLd As String, ByRef iOrdBy As Integer) As Boolean
        If sSort = "" Then
            sOrdByFLd = ""
            iOrdBy = 0
            Exit Function
        End If
        If (sSort.ToLower.IndexOf(" desc") = -1 And sSort.ToLower.IndexOf(" asc") = -1) Then
            Exit Function
        End If
        sOrdByFLd = sSort.Substring(0, sSort.IndexOf(" "))
        ' Desc is tested first, so a string containing both words yields 2.
        If sSort.ToLower.IndexOf(" desc") > -1 Then
            iOrdBy = 2
        ElseIf sSort.ToLower.IndexOf(" asc") > -1 Then
            iOrdBy = 1
        End If
    End Function

    ''' <summary>
    ''' A loopback address, IPv4 or IPv6, is replaced by all of this machine's addresses joined with
    ''' "|", and hostName is set to the machine name. Any other input comes back unchanged and
    ''' hostName is not touched. Both parameters are ByRef, so the caller's sIps changes as well.
    ''' </summary>
    Public Shared Function GetIp(ByRef sIps As String, ByRef hostName As String) As String

        If sIps = "127.0.0.1" OrElse sIps = "::1" Then
            sIps = ""
            Dim ipa As IPHostEntry = Dns.GetHostEntry(System.Environment.MachineName)
            hostName = System.Environment.MachineName
            Dim i As Integer
            Dim ip() As System.Net.IPAddress = System.Net.Dns.GetHostEntry(System.Environment.MachineName).AddressList
            For i = 0 To ipa.AddressList.Length - 1
                sIps = sIps + "|" + ipa.AddressList(i).ToString
            Next
            ' This drops the leading "|". An empty address list would leave an empty string, which
            ' Substring(1) cannot cut.
            sIps = sIps.Substring(1)
            ip = Nothing
        End If
        Return sIps
    End Function

    ''hashtable to json
    Public Shared Function toJson(ByVal arr As Object, Optional ByVal needESC As Boolean = True) As String
        ' Serialises ArrayList, Hashtable and types named Range recursively. A Hashtable becomes
        ' an object and the others become arrays. Any other value returns its ToString unquoted.
        ' Object key order follows the Hashtable's enumeration, not insertion order.
        Dim getName As String = arr.GetType.Name.ToLower
        Dim keys As System.Collections.IEnumerator
        Dim strB As New StringBuilder
        If getName = "arraylist" Or getName = "range" Or getName = "hashtable" Then
            keys = arr.GetEnumerator
        Else
            Dim str As String = arr.ToString
            Return str
        End If
        If getName = "hashtable" Then
            strB.Append("{")
        Else
            strB.Append("[")
        End If

        ' This flag writes a comma before every item except the first.
        Dim bNC1 As Int64 = 0
        Dim value As Object, strItem As String, bNeedESC As Boolean = True
        Dim key As String

        While keys.MoveNext
            If bNC1 = 1 Then
                strB.Append(",")
            End If
            bNC1 = 1
            value = keys.Current
            If getName = "hashtable" Then
                ' Hashtable items are DictionaryEntry values read through late binding. A Nothing
                ' value is written as "".
                key = value.key
                value = If(value.value, "") ' a cell without a value has no "v"
                key = toJSON_toString(key, needESC)
                strB.Append(key & ":")
            End If
            If value.GetType.Name.ToLower = "arraylist" Or value.GetType.Name.ToLower = "range" Or value.GetType.Name.ToLower = "hashtable" Then
                strB.Append(toJson(value, needESC))
            Else
                If value.GetType.Name.ToLower = "boolean" Then
                    If value Then
                        strItem = "true"
                    Else
                        strItem = "false"
                    End If
                Else
                    strItem = value.ToString
                    bNeedESC = True
                    ' Only types whose names start with "int" (Int16, Int32, Int64) are written
                    ' bare. Double, Decimal and strings are all quoted, so 5 gives 5 while 5.0 as
                    ' a Double gives "5".
                    If value.GetType.Name.ToLower.Substring(0, 3) = "int" Then
                        bNeedESC = False
                    End If
                    If bNeedESC Then
                        strItem = toJSON_toString(strItem, needESC)
                    End If
                End If
                strB.Append(strItem)
            End If
        End While
        If getName = "hashtable" Then
            strB.Append("}")
        Else
            strB.Append("]")
        End If

        Return strB.ToString
    End Function
    ''' <summary>
    ''' The text is always escaped once. With needESC it is escaped twice and wrapped in \" so it
    ''' can sit inside a JavaScript string literal. For a"b, needESC False gives "a\"b" and needESC
    ''' True gives \"a\\\"b\", which reads back as a"b after the outer literal is unescaped.
    ''' </summary>
    Private Shared Function toJSON_toString(ByVal s As String, ByVal needESC As Boolean) As String
        s = toJSON_execTranslate(s)
        If needESC Then
            s = toJSON_execTranslate(s)
            s = "\""" & s & "\"""
        Else
            s = """" & s & """"
        End If
        Return s
    End Function
    Public Shared Function toJSON_execTranslate(ByVal s As String) As String
        ' Backslashes go first so that backslashes added later are not doubled. The CRLF pair is
        ' handled before lone LF and CR so it becomes \r\n and not \r followed by \n. Other
        ' control characters pass through unchanged.
        s = s.Replace("\", "\\")
        s = s.Replace(vbCrLf, "\r\n")
        s = s.Replace(vbLf, "\n")
        s = s.Replace(vbCr, "\r")
        s = s.Replace(vbBack, "\b")
        s = s.Replace(vbTab, "\t")
        s = s.Replace("""", "\""")
        Return s

    End Function
    ''' <summary>
    ''' A text as an XPath string literal: in single quotes, in double quotes when it holds a single
    ''' quote, and through concat when it holds both.
    ''' </summary>
    ''' <summary>
    ''' A grid row's hover script: it paints the row in sColor unless the row shows sSelColor, the
    ''' two compared in the form the browser reports colours in.
    ''' </summary>
    Public Shared Function rowHoverScript(ByVal sSelColor As String, ByVal sColor As String) As String
        Return "var d=document.createElement('div');d.style.backgroundColor='" & sSelColor & "';if(d.style.backgroundColor!=this.style.backgroundColor){this.style.backgroundColor='" & sColor & "'}"
    End Function
    ''' <summary>
    ''' For it's this produces concat('it',"'",'s'), so each single quote sits alone inside double
    ''' quotes.
    ''' </summary>
    Public Shared Function XPathLiteral(ByVal s As String) As String
        If s.IndexOf("'"c) < 0 Then Return "'" & s & "'"
        If s.IndexOf(""""c) < 0 Then Return """" & s & """"
        Return "concat('" & s.Replace("'", "',""'"",'") & "')"
    End Function
    ''' <summary>
    ''' Parses JSON text into an ArrayList, a Hashtable or a string. Numeric scalars come back as
    ''' their text unchanged. Other scalars, including true, false and null, come back as text with
    ''' quotes cleared by ESCalculator.clearDblMarks and escapes undone by clearReg. Tokens are not
    ''' trimmed.
    ''' </summary>
    Public Shared Function JSONto(ByVal source As String)
        Dim isList As Boolean = False
        Dim isMap As Boolean = False
        Dim returnV As Object

        If source.StartsWith("[") Then
            isList = True
            returnV = New ArrayList()
        ElseIf source.StartsWith("{") Then
            isMap = True
            returnV = New Hashtable()
        Else
            If IsNumeric(source) = False Then
                source = ESCalculator.clearDblMarks(source, "")
                source = clearReg(source)
            End If
            Return source
        End If
        ' The last character is taken to close the first, so "[1,2]" becomes "1,2".
        source = source.Remove(source.Length - 1, 1)
        source = source.Remove(0, 1)
        If source.Length = 0 Then
            Return returnV
        End If
        Dim sIndex As Integer, eIndex As Integer
        Dim token As String
        Dim strKey As String, strValue As String, value As Object, item As Object
        ' Each getArgToken call cuts one top-level item from source and sets source to Nothing
        ' after the last one, which ends the loop. A trailing comma, as in "1,", leaves "" and
        ' yields one more empty item.
        Do
            token = getArgToken(source)
            If isList Then
                item = JSONto(token)
                returnV.add(item)
            ElseIf isMap Then
                ' The key is the text before the first colon, with its quotes cleared. A token
                ' with no colon is stored under the key "". When a key repeats, the last value
                ' wins.
                sIndex = token.IndexOf(":")
                If sIndex < 0 Then
                    strKey = ""
                    strValue = token
                Else
                    strKey = token.Substring(0, sIndex)
                    strKey = ESCalculator.clearDblMarks(strKey, "")
                    strValue = token.Substring(sIndex + 1)
                End If
                value = JSONto(strValue)
                If returnV.ContainsKey(strKey) Then
                    returnV.Item(strKey) = value
                Else
                    returnV.add(strKey, value)
                End If

            End If
        Loop While (Not source Is Nothing)
        Return returnV
    End Function
    ''' <summary>
    ''' An escaped backslash is parked as Chr(27) so that "\\n" becomes a backslash followed by n
    ''' and not a line feed. It is turned back into one backslash at the end. Any Chr(27) already in
    ''' the input also ends up as a backslash.
    ''' </summary>
    Public Shared Function clearReg(ByVal s As String) As String
        s = s.Replace("\\", Chr(27))
        s = s.Replace("\n", vbLf)
        s = s.Replace("\r", vbCr)
        s = s.Replace("\b", vbBack)
        s = s.Replace("\t", vbTab)
        s = s.Replace("\""", """")
        s = s.Replace(Chr(27), "\")
        Return s
    End Function
    ''' <summary>
    ''' Returns the text up to the first comma outside quotes and brackets. A backslash skips the
    ''' next character, quotes switch off bracket and comma handling, and brackets count depth. On
    ''' return, s holds Nothing when the token reached the end, "" when the comma was the last
    ''' character, and otherwise the text after the comma. For "1,2", the first call gives "1" and
    ''' leaves "2".
    ''' </summary>
    Private Shared Function getArgToken(ByRef s As String) As String
        Dim sCode As String
        If s.Length = 0 Then
            s = Nothing
            Return ""
        End If
        Dim i As Integer = 0, k As Integer = s.Length, endFlag As Boolean = False, listDepth As Integer = 0, markDic As Integer = 0
        Dim tempToken As String = "", returnV As String
        While endFlag = False And i < k
            sCode = s.Substring(i, 1)
            i += 1
            ' Skipping one character keeps an escaped quote from ending a string.
            If sCode = "\" Then
                i += 1 'for \" ignore "
            ElseIf markDic = 0 Then
                Select Case sCode
                    Case """"
                        markDic = 1
                    Case "{", "["
                        listDepth += 1
                    Case "]", "}"
                        listDepth -= 1
                    Case ","
                        If listDepth = 0 Then
                            endFlag = True
                            i -= 1
                        End If
                End Select
            ElseIf markDic = 1 AndAlso sCode = """" Then
                markDic = 0
            End If
        End While
        returnV = s.Substring(0, i)
        If i = k Then
            s = Nothing
        ElseIf (i + 1) = k Then
            s = ""
        Else
            s = s.Substring(i + 1)
        End If
        Return returnV

    End Function

    ''' <summary>
    ''' Stores the book's data in the Session "bookDatas" Hashtable under the book's kk key. A
    ''' second save for the same key replaces the entry. The table is written back so a newly
    ''' created one is kept.
    ''' </summary>
    Public Shared Sub SaveBookToSession(ByRef page As Page, ByRef moBaseBook As BaseBook)
        Dim currBookDatas As Hashtable, bDataBase64 As BookData, bookKey As String
        currBookDatas = page.Session("bookDatas")
        moBaseBook.toSession(bDataBase64)
        If currBookDatas Is Nothing Then
            currBookDatas = New Hashtable
        End If

        bookKey = moBaseBook.BookProp.kk
        If currBookDatas.ContainsKey(bookKey) Then
            currBookDatas.Item(bookKey) = bDataBase64
        Else
            currBookDatas.Add(bookKey, bDataBase64)
        End If

        If Not currBookDatas Is Nothing Then
            page.Session("bookDatas") = currBookDatas
        End If
    End Sub
    '-------------------------This function is common! handle page's printing setting  ---------------------
    Public Shared Sub setPrintProp(ByRef page As Page, ByVal s As String)
        '--------------------------------11.25-------------------------------------
        Dim xd As New XmlDocument
        ' With no resolver, the document's DTDs and external entities are not fetched. The first
        ' child of the root holds one element per sheet, each with Prop children. A per-sheet
        ' table keyed by the sheet's "sh" attribute becomes the client object named printing.
        xd.XmlResolver = Nothing
        If s.Length = 0 Then Exit Sub
        xd.LoadXml(s) 'initialize the print property
        If xd.DocumentElement.ChildNodes.Count = 0 Then Exit Sub
        Dim htTmp As Hashtable, htSheets As New Hashtable
        Dim margin0 As Object, margin1() As String
        Dim xel As XmlElement, xUp As XmlElement
        Dim shn As String, dtmp As Double, m As Integer
        Dim scS As String
        margin1 = New String() {"leftMargin", "topMargin", "rightMargin", "bottomMargin"}
        For Each xel In xd.DocumentElement.FirstChild.ChildNodes
            htTmp = New Hashtable
            xUp = xel.SelectSingleNode("Prop[@PropName='WebPageHeader']")
            If xUp Is Nothing = False Then
                s = xUp.GetAttribute("PropValue1")
            Else
                s = ""
            End If
            htTmp.Add("header", s)
            xUp = xel.SelectSingleNode("Prop[@PropName='WebPageFooter']")
            If xUp Is Nothing = False Then
                s = xUp.GetAttribute("PropValue1")
            Else
                s = ""
            End If
            htTmp.Add("footer", s)

            xUp = xel.SelectSingleNode("Prop[@PropName='Orientation']")
            If xUp Is Nothing = False Then
                s = xUp.GetAttribute("PropValue1")
            Else
                s = ""
            End If
            ' Only a PropValue1 of "1" counts as portrait. A missing Orientation gives False.
            htTmp.Add("portrait", IIf(s = "1", True, False))
            xUp = xel.SelectSingleNode("Prop[@PropName='Margin']")
            If xUp Is Nothing = False Then
                s = xUp.GetAttribute("PropValue1")
                ' The margin string is "left|top|right|bottom", in points. "72|36|72|36" becomes
                ' 2.5, 1.3, 2.5 and 1.3. Fewer than four parts, or non-numeric parts, make the
                ' loop throw.
                margin0 = s.Split("|"c)
                For m = 0 To 3
                    htTmp.Add(margin1(m), PointsToCentimeters(margin0(m)))
                Next
            End If
            ' Hashtable.Add throws when two sheets share an "sh" value.
            htSheets.Add(xel.GetAttribute("sh").ToString, htTmp)
        Next

        '----------------------------------create sheets printing property-------------------------------
        scS = "<SCRIPT LANGUAGE=javascript>"
        ' toJson runs with needESC True, so its \" quoting is correct once it sits inside the
        ' double-quoted eval argument. The block is registered once per page type under
        ' "setPrint".
        scS = scS & "printing=eval(""(" & toJson(htSheets) & ")"");"
        scS &= "</SCRIPT>"
        page.ClientScript.RegisterClientScriptBlock(page.GetType, "setPrint", scS)
        '----------------------------------create sheets printing property end -------------------------------
        '----------------------------------11.25-------------------------------------
    End Sub

    ''' <summary>
    ''' v is already a Double, so the IsNumeric check passes. The result is v times 0.035, rounded
    ''' to one decimal: 72 gives 2.5.
    ''' </summary>
    Private Shared Function PointsToCentimeters(ByVal v As Double) As Double
        If IsNumeric(v) Then
            Return Math.Round(v * 0.035, 1)
        End If
    End Function

    ''设置指定工作表的页面属性
    Public Shared Sub setPrintSet1(ByRef page As Page, ByVal node As XmlElement)
        ' Overwrites fields of the existing client object printing for one sheet, using the node's
        ' head, foot, way, l, r, t and b attributes. A "set" attribute must exist and be non-zero.
        ' A way of "0" means portrait. The margins are inserted as written, so they must already
        ' be valid script numbers.
        If node Is Nothing Then Exit Sub
        If node.Attributes.GetNamedItem("set") Is Nothing Then Exit Sub
        If node.GetAttribute("set") = 0 Then Exit Sub
        Dim scS As StringBuilder
        Dim s As String
        scS = New StringBuilder
        With scS
            .Append("<script language=javascript>" & vbCrLf)
            .Append("printing.header = """ & toJSON_execTranslate(node.GetAttribute("head")) & """;" & vbCrLf)
            .Append("printing.footer = """ & toJSON_execTranslate(node.GetAttribute("foot")) & """;" & vbCrLf)
            If node.GetAttribute("way") = 0 Then
                .Append("printing.portrait = true;" & vbCrLf)
            Else
                .Append("printing.portrait = false;" & vbCrLf)
            End If
            .Append("printing.leftMargin = " & node.GetAttribute("l") & ";" & vbCrLf)
            .Append("printing.rightMargin = " & node.GetAttribute("r") & ";" & vbCrLf)
            .Append("printing.topMargin = " & node.GetAttribute("t") & ";" & vbCrLf)
            .Append("printing.bottomMargin = " & node.GetAttribute("b") & ";" & vbCrLf)
            .Append(vbCrLf & "<")
            .Append("/script>" & vbCrLf)
            s = .ToString
        End With
        ' The startup script is only registered when IsClientScriptBlockRegistered reports no
        ' "setPrint" block.
        If page.ClientScript.IsClientScriptBlockRegistered("setPrint") = False Then
            page.ClientScript.RegisterStartupScript(page.GetType, "setPrint", s)
        End If
    End Sub
    Public Shared Sub checkInAtLeave(page As Page, ByVal bookKey As String, Optional removeBookDataFromSession As Boolean = True, Optional isLasKK As Boolean = False)
        ' "dowi" is cleared on every leave except when isLasKK is set.
        If isLasKK = False AndAlso page.Session("dowi") Is Nothing = False Then
            page.Session("dowi") = Nothing
        End If
        If page.Session("conn") Is Nothing Then Exit Sub
        If page.Session("bookDatas") Is Nothing Then Exit Sub
        Dim currBookDatas As Hashtable = page.Session("bookDatas")
        If currBookDatas.Count = 0 Then Exit Sub
        If currBookDatas.ContainsKey(bookKey) = False Then Exit Sub
        ' Nothing happens unless there is a connection in Session and stored book data under
        ' bookKey.
        Dim bData As BookData = CType(currBookDatas.Item(bookKey), BookData)
        ' A reloaded page has opened the record anew before the old page's leave comes: the record stays taken.
        Dim heldAgain As Boolean = False
        ' Another stored entry that is not read-only and has the same RcId keeps the record
        ' checked out. Only the entry for this key is then removed.
        For Each otherKey As String In currBookDatas.Keys
            Dim other As BookData = CType(currBookDatas.Item(otherKey), BookData)
            If otherKey <> bookKey AndAlso Not other.thisBook.IsReadOnly AndAlso other.thisBook.RcId = bData.thisBook.RcId Then heldAgain = True
        Next
        If Not heldAgain Then ESVbPub.checkInBook(CType(page.Session("conn"), connInfo), bData.thisBook, removeBookDataFromSession)
        If removeBookDataFromSession Then
            currBookDatas.Remove(bookKey)
            ' The removal was made on the instance read from Session, so the early exit does not
            ' bring the entry back.
            If currBookDatas.Count = 0 Then Exit Sub
            page.Session("bookDatas") = currBookDatas
        End If
    End Sub

    ''make common groupfilter
    Public Shared Function makeGrpFilter(ByVal fldIds As String, ByVal fldVs As String, Optional ByVal isView As Boolean = False) As String
        ' Pairs the "_$"-separated field ids and values by position into a <conds> element of "="
        ' conditions. The count is the smaller upper bound, so the last piece is not used:
        ' "a_$b_$" with "1_$2_$" gives conditions a=1 and b=2, while plain "a" gives "".
        If fldIds Is Nothing OrElse fldIds.Length = 0 Then Return ""
        If fldVs Is Nothing OrElse fldVs.Length = 0 Then Return ""
        Dim aidsName, AidsV As String, i, iAsSil As Integer
        Dim grpIds, grpVs
        Dim xd1 As New XmlDocument
        Dim xpEl10, xpEl11 As XmlElement
        grpIds = Split(fldIds, "_$")
        grpVs = Split(fldVs, "_$")
        iAsSil = UBound(grpIds)
        If iAsSil > UBound(grpVs) Then iAsSil = UBound(grpVs)
        If iAsSil = 0 Then Return ""
        xpEl11 = xd1.CreateElement("conds")
        For i = 0 To iAsSil - 1
            aidsName = grpIds(i)
            AidsV = grpVs(i)
            xpEl10 = xd1.CreateElement("cond")
            xpEl11.AppendChild(xpEl10)
            With xpEl10
                .SetAttribute("f", aidsName)
                .SetAttribute("op", "=")
                .SetAttribute("v", AidsV)
            End With
        Next
        Return xpEl11.OuterXml
    End Function

    ''return returnstr function
    Public Shared Sub ReturnStr(ByRef thisconn As connInfo, ByRef page As Page)
        ' Loads the grid style for the connection through ESWCom10.DataGridStyleClass and copies
        ' it into a styleInfo. An empty or zero setting falls back to a fixed default. The result
        ' is stored in Session "GridStyleStructure". On failure the error is reported and the
        ' session is left as it was.
        Dim gs As ESWCom10.DataGridStyle
        Dim style As styleInfo
        style = New styleInfo
        gs = New ESWCom10.DataGridStyleClass
        With gs
            .conn(thisconn.m_state)
            If .ReturnValue() = False Then
                errWindow.errDebug(page, .errNumber, .errDesc, True)
                Exit Sub
            End If
            style.thBgColor = IIf(.Titbackcolor = "", "#c9d7e4", .Titbackcolor) ''表头背景色
            style.thbgFontColor = IIf(.TitFontcolor = "", "#000000", .TitFontcolor) ''表头字体颜色
            style.thbgFontName = IIf(.TitFontname = Nothing, Resources.res.S00572, .TitFontname) ''表头字体名称
            style.thbgFontSize = IIf(.TitFontsize = 0, 12, .TitFontsize) ''表头字体大小
            style.theight = IIf(.TitHeight = 0, 24, .TitHeight) ''表头行高
            style.setBold = IIf(.TitBold = 0, 0, .TitBold)                                          '是否加粗
            style.setItalic = IIf(.TitItalic = 0, 0, .TitItalic)                                    ''是否倾斜
            style.setOverline = IIf(.TitOverline = 0, 0, .TitOverline)                              '是否上划线
            style.setUnderline = IIf(.TitUnderline = 0, 0, .TitUnderline)                           '是否下划线
            style.setStrikeout = IIf(.TitStrikeout = 0, 0, .TitStrikeout)                           '是否穿过中间
            style.setClrj = IIf(.TitClrj = 0, 0, .TitClrj)                                         '设置内容是否对齐
            ''数据行样式 Start-----------------/
            ''行背景颜色,字体颜色,字体名称
            style.HbgColor = IIf(.CInBackcolor = "", "#ffffff", .CInBackcolor)
            style.HbgFontColor = IIf(.CInFontcolor = "", "#000000", .CInFontcolor)
            style.HbgFontName = IIf(.CInFontname = "", Resources.res.S00572, .CInFontname)
            ''行字体大小,行高
            style.HbgFontSize = IIf(.CInFontsize = 0, 12, .CInFontsize)
            style.Htheight = IIf(.CInHeight = 0, 24, .CInHeight)
            ''是否加粗,斜体,上划线,下划线,穿过中间,内容对齐方式,列宽自动调整
            style.setHBold = IIf(.CInBold = 0, 0, .CInBold)
            style.setHItalic = IIf(.CInItalic = 0, 0, .CInItalic)
            style.setHOverline = IIf(.CInOverline = 0, 0, .CInOverline)
            style.setHUnderline = IIf(.CInUnderline = 0, 0, .CInUnderline)
            style.setHStrikeout = IIf(.CInStrikeout = 0, 0, .CInStrikeout)
            style.setHClrj = IIf(.CInClrj = 0, 0, .CInClrj)
            style.setHWeight = IIf(.CInWidthFlag = 0, 0, .CInWidthFlag)
            ''数据行样式 End-----------------/

            style.thselBgColor = IIf(.CInSelect = "", "#c9d7e4", .CInSelect) ''选择行背景色
            style.thoverColor = IIf(.CInOver = "", "#E1E8EF", .CInOver) ''鼠标上移行背景色
            ' This reads CInBackcolor like HbgColor, but an empty value falls back to a different
            ' colour.
            style.thoutColor = IIf(.CInBackcolor = "", "#FFF5D7", .CInBackcolor) ''鼠标离开行背景色
            style.turnColor1 = IIf(.CInTurnOne = "", "white", .CInTurnOne) ''行颜色交替一色
            style.turnColor2 = IIf(.CInTurnTwo = "", "#E1E8EF", .CInTurnTwo)   ''行颜色交替二色
            style.turnflag = IIf(.CInStyleFlag = 0, 0, .CInStyleFlag)  ''标识是否启用行颜色交替
            ' The fallback is the string "20"; otherwise the stored row count is used.
            style.pageSize = IIf(.CInRowNum = 0, "20", .CInRowNum)
        End With
        page.Session.Item("GridStyleStructure") = style
    End Sub
    '' check Login ipList
    Public Shared Function checkIPList(ByVal ipList As String, ByRef errList As String) As Boolean
        Dim ips() As String = Split(ipList, "|")
        Dim i, strIp As String
        Dim valid As Boolean = True
        Dim m As Integer
        For m = 0 To UBound(ips)
            strIp = ips(m).Trim
            If checkIpPatternValid(strIp) = False Then
                valid = False
                If errList = "" Then
                    errList = strIp
                Else
                    errList = errList & " , " & strIp
                End If
            End If
        Next

        Return valid
    End Function
    ''' <summary>
    ''' An address needs exactly four dot-separated parts. Only the last part is checked with the
    ''' wildcard and range rules.
    ''' </summary>
    Private Shared Function checkIpPatternValid(ByVal ipAddr As String) As Boolean
        Dim ipParts As String()
        ipParts = Split(ipAddr, ".")
        Dim m, mL As Integer, rtn As Boolean
        mL = UBound(ipParts)
        If mL <> 3 Then
            Return False
        End If
        rtn = True

        For m = 0 To mL
            If checkIpPart(ipParts(m), m = mL) = False Then
                rtn = False
                Exit For
            End If
        Next
        Return rtn
    End Function

    ''' <summary>
    ''' A normal part is numeric, at most three characters long, and between 0 and 255. The last
    ''' part may also be "*" or a range "m-n" with both ends in 0–255 and m less than n: "5-20"
    ''' passes, while "20-5" and "7-7" do not.
    ''' </summary>
    Private Shared Function checkIpPart(ByVal ipPart As String, Optional ByVal lastPart As Boolean = False) As Boolean
        ipPart = ipPart.Trim
        Dim normalPart As Boolean = False
        If IsNumeric(ipPart) AndAlso Len(ipPart) <= 3 AndAlso (CInt(ipPart) >= 0 And CInt(ipPart) <= 255) Then
            normalPart = True
        End If
        If lastPart = False Then
            Return normalPart
        Else
            'if is lastPart   *
            'or m-n       *
            'or only n
            ' also allow single *, no need m-n (but 5 < 20)

            If ipPart = "*" Then
                normalPart = True
                Return True
            End If

            Dim ss() As String = Split(ipPart, "-")
            If UBound(ss) <> 1 Then
                Return normalPart
            End If
            Dim s1 As String = ss(0)
            Dim s2 As String = ss(1)
            ' An incomplete range such as "5-" has an empty second half. It fails this test and
            ' falls back to the plain-number result.
            If IsNumeric(s1) = False Or Len(s1) > 3 Or IsNumeric(s2) = False Or Len(s2) > 3 Then
                Return normalPart
            End If
            Dim not1, not2 As Integer
            not1 = CInt(s1)
            not2 = CInt(s2)

            If not1 >= 0 And not1 <= 255 And not2 >= 0 And not2 <= 255 And not1 < not2 Then
                normalPart = True
            End If

            Return normalPart

        End If

    End Function

    ''' <summary>
    ''' Turns an element into {"name":[{attributes},[children]]}. &lt;a x="1"&gt;t&lt;/a&gt; becomes
    ''' {"a":[{"x":"1"},["t"]]}, and an element with no children gets []. Only double quotes are
    ''' escaped, doubled when needESC is set. Every child must be an XmlText or an XmlElement; any
    ''' other node type makes the cast throw.
    ''' </summary>
    Public Shared Function Xml2Json(ByVal node As XmlElement, Optional ByVal needESC As Boolean = True) As String
        Dim atts As XmlAttributeCollection, att As XmlAttribute
        atts = node.Attributes
        Dim enumAtt As System.Collections.IEnumerator
        enumAtt = atts.GetEnumerator
        Dim attr0 As New StringBuilder, tmp As String, attName As String, attValue As String
        While enumAtt.MoveNext
            att = enumAtt.Current
            attName = att.Name
            attValue = att.Value
            If needESC Then
                attValue = attValue.Replace("""", "\\""")
            Else
                attValue = attValue.Replace("""", "\""")
            End If
            If attr0.Length > 0 Then
                attr0.Append(",")
            End If
            attr0.Append("""" + attName + """:""" + attValue + """")
        End While
        attr0.Insert(0, "{")
        attr0.Append("},")
        If node.HasChildNodes Then

            Dim attr As New StringBuilder
            Dim childNode As XmlNodeList = node.ChildNodes

            enumAtt = childNode.GetEnumerator
            Dim iIndex As Integer = attr0.Length - 1
            Dim textValue As String
            While enumAtt.MoveNext
                If attr.Length > 0 Then
                    attr.Append(",")
                End If
                If TypeOf enumAtt.Current Is XmlText Then
                    textValue = CType(enumAtt.Current, XmlText).Data
                    If needESC Then
                        textValue = textValue.Replace("""", "\\""")
                    Else
                        textValue = textValue.Replace("""", "\""")
                    End If
                    attr.Append("""" + textValue + """")
                Else
                    attr.Append(Xml2Json(CType(enumAtt.Current, XmlElement), needESC))
                End If
            End While
            attr.Insert(0, "[")
            attr.Append("]")
            attr0.Append(attr)
        Else

            attr0.Append("[")
            attr0.Append("")
            attr0.Append("]")
        End If
        attr0.Insert(0, """" + node.Name + """:[")
        attr0.Insert(0, "{")
        attr0.Append("]}")
        tmp = attr0.ToString
        Return tmp
    End Function

    ''' <summary>
    ''' Parses the content as XML and rebuilds it from its root's children, so the root element
    ''' itself is not written. Listed tags are kept, other elements are shown as escaped text, and
    ''' text is HTML-encoded.
    ''' "&lt;div&gt;&lt;b&gt;x&lt;/b&gt;&lt;script&gt;y&lt;/script&gt;&lt;/div&gt;" gives
    ''' "&lt;b&gt;x&lt;/b&gt;&amp;lt;script&amp;gt;y&amp;lt;/script&amp;gt;". Content that is not
    ''' well-formed XML is escaped as a whole.
    ''' </summary>
    Public Shared Function checkHtmlContent(ByVal hContent As String)
        Dim arrMark As New ArrayList
        Dim xDoc As New XmlDocument
        Dim xRoot As XmlElement
        Dim sRet As String = String.Empty
        xDoc.XmlResolver = Nothing
        arrMark = getArrayMark()
        Try
            xDoc.LoadXml(hContent)
            xRoot = xDoc.DocumentElement
            getNodeStr(xRoot, arrMark, sRet)
            Return sRet
        Catch ex As Exception
            Return hContent.Replace("<", "&lt;").Replace(">", "&gt;")
        End Try
    End Function
    Private Shared Sub getNodeStr(ByVal node As XmlNode, ByVal arrMark As ArrayList, Optional ByRef retStr As String = "")
        Dim child As XmlNode, att As XmlAttribute, bIsSpe As Boolean
        For Each child In node.ChildNodes
            If child.NodeType = XmlNodeType.Element Then
                bIsSpe = False
                ' The lookup is case-sensitive, so a tag written as <B> is not in the list and is
                ' escaped.
                If arrMark.IndexOf(child.Name) <> -1 Then
                    bIsSpe = True
                End If
                If bIsSpe Then
                    retStr = retStr & "<" & child.Name
                    For Each att In child.Attributes
                        ' Attributes whose names start with "on", in any case, are dropped, as are
                        ' script URLs. The remaining values are attribute-encoded.
                        If att.Name.ToLower.StartsWith("on") = False AndAlso isScriptUrl(att.Value) = False Then
                            retStr = retStr & " " & att.Name & "=""" & HttpUtility.HtmlAttributeEncode(att.Value) & """"
                        End If
                    Next
                    retStr = retStr & ">"
                    If child.HasChildNodes Then
                        getNodeStr(child, arrMark, retStr)
                    End If
                    retStr = retStr & "</" & child.Name & ">"
                Else
                    ' Everything inside a tag that is not listed is escaped as well, including
                    ' listed tags nested within it.
                    retStr = retStr & child.OuterXml.Replace("<", "&lt;").Replace(">", "&gt;")
                End If
            ElseIf child.NodeType = XmlNodeType.Text Then
                retStr = retStr & HttpUtility.HtmlEncode(child.InnerText)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Whitespace and control characters are removed and the text is lower-cased before the prefix
    ''' test, so " Java Script:x" still counts as a script URL.
    ''' </summary>
    Private Shared Function isScriptUrl(ByVal v As String) As Boolean
        Dim sb As New StringBuilder
        For Each c As Char In v
            If Not Char.IsWhiteSpace(c) AndAlso Not Char.IsControl(c) Then sb.Append(Char.ToLower(c))
        Next
        Dim t As String = sb.ToString
        Return t.StartsWith("javascript:") OrElse t.StartsWith("vbscript:")
    End Function
    ''' <summary>
    ''' The tag names kept by checkHtmlContent, all lower case. "span" appears twice, which changes
    ''' nothing since the list is only searched.
    ''' </summary>
    Private Shared Function getArrayMark()
        Dim arr As New ArrayList
        arr.Add("html")
        arr.Add("body")
        arr.Add("h1")
        arr.Add("h2")
        arr.Add("h3")
        arr.Add("h4")
        arr.Add("h5")
        arr.Add("h6")
        arr.Add("p")
        arr.Add("font")
        arr.Add("basefont")
        arr.Add("b")
        arr.Add("i")
        arr.Add("u")
        arr.Add("big")
        arr.Add("small")
        arr.Add("s")
        arr.Add("strike")
        arr.Add("tt")
        arr.Add("sub")
        arr.Add("sup")
        arr.Add("marquee")
        arr.Add("blink")
        arr.Add("br")
        arr.Add("nobr")
        arr.Add("wbr")
        arr.Add("em")
        arr.Add("strong")
        arr.Add("address")
        arr.Add("cite")
        arr.Add("code")
        arr.Add("kbd")
        arr.Add("a")
        arr.Add("map")
        arr.Add("area")
        arr.Add("base")
        arr.Add("link")
        arr.Add("button")
        arr.Add("table")
        arr.Add("tr")
        arr.Add("th")
        arr.Add("td")
        arr.Add("thead")
        arr.Add("caption")
        arr.Add("col")
        arr.Add("colgroup")
        arr.Add("center")
        arr.Add("spacer")
        arr.Add("hr")
        arr.Add("img")
        arr.Add("style")
        arr.Add("span")
        arr.Add("input")
        arr.Add("select")
        arr.Add("option")
        arr.Add("textarea")
        arr.Add("label")
        arr.Add("ol")
        arr.Add("ul")
        arr.Add("li")
        arr.Add("span")
        Return arr
    End Function

    ''' <summary>
    ''' Returns "no", "all", or a "from,to" date string for filtering work items. With no DoWiCond
    ''' in Session, the user's options decide. ShowDoneWi 1 gives "no" and 0 gives "all". Otherwise
    ''' WiDateUnit 7, 6, 5 or 4 means years, months, weeks or days, counting the current unit. With
    ''' days and a count of 3, the range starts two days before today and ends today at 23:59:59.
    ''' </summary>
    Public Shared Function getComFilter(ByRef thisconn As connInfo, ByRef page As Page) As String
        '--------------登录工作单过滤条件---------------------------
        Dim userOpt As CESType_UserOption, sToday As String, Year2 As Integer
        Dim oUser As ESUser = New ESUserClass
        Dim sDateBen As DateTime
        Dim strCon As String
        Dim wiconds As Object, sBenStirng As String
        ' Session returns Nothing for a missing key, and Nothing compares equal to "", so a
        ' missing key also takes this branch.
        If page.Session("DoWiCond") = "" Then
            With oUser
                .conn(thisconn.m_state)
                userOpt = .GetOption(CShort(thisconn.m_state.userId))
                If userOpt.ShowDoneWi = 1 Then
                    Return "no"
                ElseIf userOpt.ShowDoneWi = 0 Then
                    Return "all"
                Else
                    ' Any other unit leaves both ends Nothing, and the result is just ",".
                    Select Case userOpt.WiDateUnit
                        Case 7
                            Year2 = userOpt.WiDateNum
                            sDateBen = DateAdd("yyyy", 0 - (Year2 - 1), Today)
                            sBenStirng = CStr(Year(sDateBen)) + "-1-1"
                            sToday = CStr(Year(Today)) + "-12-31 23:59:59"
                        Case 6
                            Year2 = userOpt.WiDateNum
                            sDateBen = DateAdd("m", 0 - (Year2 - 1), Today)
                            sBenStirng = CStr(Year(sDateBen)) + "-" + CStr(Month(sDateBen)) + "-" + CStr(1)
                            sDateBen = DateAdd(DateInterval.Month, 1, Today)
                            ' The last day of this month is the first day of next month minus one
                            ' day. CStr formats it in the current culture.
                            sToday = CStr(DateAdd(DateInterval.Day, -1, DateSerial(Year(sDateBen), Month(sDateBen), 1))) + " 23:59:59"
                        Case 5
                            Year2 = userOpt.WiDateNum
                            sBenStirng = CStr(DateAdd("ww", 0 - (Year2 - 1), Today))
                            sToday = CStr(Today) + " 23:59:59"
                        Case 4
                            Year2 = userOpt.WiDateNum
                            sBenStirng = CStr(DateAdd("d", 0 - (Year2 - 1), Today))
                            sToday = CStr(Today) + " 23:59:59"
                    End Select
                End If
            End With
        Else
            If page.Session("DoWiCond") = "all" Then Return "all"
            ' The session value has the form "from,to". Each end is used only when it is
            ' non-empty, and the end-of-day time is added to the "to" part.
            wiconds = Split(page.Session("DoWiCond"), ",") 'condt+CStr(from)+","+condf+endDateS  
            If wiconds(0) <> "" Then
                sBenStirng = wiconds(0)
            End If
            If wiconds(1) <> "" Then
                sToday = wiconds(1) & " 23:59:59"
            End If
        End If
        strCon = sBenStirng + "," + sToday
        Return strCon
    End Function

    ''' <summary>
    ''' For "all", the Session "grpFilter" value is returned as it is, and "no" is passed on
    ''' unchanged. Otherwise wi.comDate "&gt;=" and "&lt;=" conditions are appended to the
    ''' conditions in grpFilter, or to a new &lt;conds&gt; element when grpFilter is empty. The
    ''' changed XML is returned but not stored back. When no condition results, the return value is
    ''' "".
    ''' </summary>
    Public Shared Function getComFilterXml(ByRef thisconn As connInfo, ByRef page As Page) As String
        ''-------------------登录工作单过滤--------Start-----------
        Dim comCon, from1, end1, conR As String
        Dim comFromS, comEndS As String
        Dim comNo, dd2
        Dim xDoc1 As New XmlDocument
        Dim xEle0, xEle1 As XmlElement

        comCon = getComFilter(thisconn, page)
        If comCon = "all" Then
            Return page.Session("grpFilter")
        ElseIf comCon = "no" Then
            Return "no"
        End If
        comNo = Split(comCon, ",") ''condt+CStr(from)+","+condf+endDateS
        comFromS = comNo(0)
        comEndS = comNo(1)
        '----------------------------------------过滤时完成工作
        If page.Session("grpFilter") = "" Then
            xEle1 = xDoc1.CreateElement("conds")
        Else
            ' A non-empty grpFilter must be XML whose root element receives the new conditions.
            xDoc1.LoadXml(page.Session("grpFilter"))
            xEle1 = xDoc1.DocumentElement
        End If
        If comFromS <> "" Then
            xEle0 = xDoc1.CreateElement("cond")
            xEle1.AppendChild(xEle0)
            With xEle0
                .SetAttribute("f", "wi.comDate")
                .SetAttribute("op", ">=")
                .SetAttribute("v", comFromS)
            End With
        End If
        If comEndS <> "" Then
            xEle0 = xDoc1.CreateElement("cond")
            xEle1.AppendChild(xEle0)
            With xEle0
                .SetAttribute("f", "wi.comDate")
                .SetAttribute("op", "<=")
                .SetAttribute("v", comEndS)
            End With
        End If
        If xEle1.HasChildNodes Then
            Return xEle1.OuterXml
        Else
            Return ""
        End If
        '--------------------------------------登录工作单过滤--------End---------
    End Function
    ''' <summary>
    ''' The value must pass IsNumeric and, once trimmed, be digits only. " 42 " passes; "-5", "1.0"
    ''' and "1e3" fail.
    ''' </summary>
    Public Shared Function IsInteger(ByVal Expression As Object) As Boolean
        Dim reg As New System.Text.RegularExpressions.Regex("^\d+$")
        '' 如果表达式不是一个数字返回False
        If IsNumeric(Expression) = False Then Return False
        Return reg.IsMatch(Trim((Expression)))
    End Function

    Public Shared Function IsDecimal(ByVal Expression As Object) As Boolean

        ' The value needs digits, a point and more digits. "3.14" passes; "3", ".5" and "-1.5"
        ' fail.
        Dim reg As New System.Text.RegularExpressions.Regex("^(\d+)(\.\d+)$")
        '' 如果表达式不是一个数字返回False
        If IsNumeric(Expression) = False Then Return False
        Return reg.IsMatch(Trim(Expression))

    End Function
    ''' <summary>
    ''' NoSort makes CreateDropList bind without setting a sort.
    ''' </summary>
    Public Enum SortType
        Asc = 0
        Desc = 1
        NoSort = 2
    End Enum
End Class
End Namespace
