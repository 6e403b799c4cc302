Imports System.Xml

Namespace ESWeb10
''' <summary>
''' 一张打开的表单：模板 XML、单元格数据（ArrV）及其计算、格式。
''' 模板（moTpRoot）：&lt;tp popprint&gt;&lt;WebContent&gt;bk, css, sts, fs, fcsall, dvsall, charts, pics&lt;/WebContent&gt;
''' &lt;ts&gt;&lt;t i n s sh r1 c1 r2 c2&gt;&lt;f i n sh r1 c1 r2 c2 bt s hm [nn xl st rules tree tpara]/&gt;&lt;/t&gt;&lt;/ts&gt;&lt;/tp&gt;
''' （各节点的属性见 stubs/seed/30-template.sql）。表页、行、列在 XML 中从 1 起；t@s 1 单行、2 向下扩行、3 向右扩列。
''' ArrV：表页（0 起）→ 行（0..行数，第 0 行只放列宽 width）→ 单元格（第 0 列只放行高 height），
''' 每个单元格一个 Hashtable：v 值、txt 显示文字、fid 字段号、s 编辑样式（editStyle，无 s 为普通单元格）、bt 基本类型、
''' css 样式类、rowSpan/colSpan（合并区域的左上格）、被合并的格 s=sHide 且 mr/mc 为左上格的行列。
''' moSheetInfo：每表页一个 Hashtable：DisplayGridline、DisplayHeader、isHide、rows、cols（页面另设 rowsLoaded）。
''' 记录 XML（makeRcXml、localDB.RcXml2LocalDB）：&lt;rc&gt;&lt;d&gt;&lt;t i rn&gt;&lt;r n&gt;&lt;f i s bt v [txt]/&gt;&lt;/r&gt;&lt;/t&gt;
''' &lt;ops sn&gt;&lt;o&gt;选项&lt;/o&gt;&lt;/ops&gt;&lt;/d&gt;&lt;links&gt;&lt;link/&gt;&lt;/links&gt;&lt;pics&gt;&lt;pic/&gt;&lt;/pics&gt;&lt;/rc&gt;；
''' 本地库中表单 kk 的数据在表 T&lt;表号&gt;（kk, rowNo 从 1 起, F&lt;字段号&gt;）。
''' </summary>
Public Class BaseBook
    Public BookProp As BookProp
    Public moTpRoot As XmlElement
    Public moTpRootOld As XmlElement
    ''' <summary>
    ''' moTsNode and the WebContent roots below are nodes inside moTpRoot, set by setNodes_; changes
    ''' made through them change the template that toSession stores.
    ''' </summary>
    Public moTsNode As XmlElement
    Public moBkRoot As XmlElement
    Public moChartsRoot As XmlElement
    Public moFsRoot As XmlElement
    Public moStsRoot As XmlElement
    Public moFcsAllRoot As XmlElement
    Public moDvsAllRoot As XmlElement
    Public moCssNode As XmlElement
    Public moRulesInputsRoot As XmlElement
    ''' <summary>本次请求中变化了的单元格：joinId → Hashtable(t 0 起表页, r, c, v, txt, css, dv)</summary>
    Public mhResult As New Hashtable
    ''' <summary>待计算的公式单元格：joinId → 公式深度</summary>
    Public mhFormulaCells As New Hashtable
    ''' <summary>
    ''' One Hashtable per sheet, in the same order as mArrV; rows and cols are the highest row and
    ''' column indexes, which are the counts less the size row or column at index 0.
    ''' </summary>
    Public moSheetInfo As ArrayList
    ''' <summary>
    ''' Rebuilt whenever moArrV is assigned, so it works on the current cell array.
    ''' </summary>
    Public moCalculator As ESCalculator
    Public moFormat As ESFormat
    Public moDebug As New DebugInfo
    Public msPrintProp As String = ""
    Public ErrDescription As String = ""
    Private moIfFormat As ESFormat
    Private mArrV As ArrayList
    Private mConn As connInfo
    ''' <summary>
    ''' True by default, so the constructor from a template records calculated cells; the session
    ''' constructor takes it from bResult.
    ''' </summary>
    Private mbResult As Boolean = True
    ''' <summary>
    ''' True only while the first constructor loads stored data, so expandForm then leaves file
    ''' positions in the local database as they are.
    ''' </summary>
    Private mbOpening As Boolean
    ''' <summary>
    ''' Comma-separated field ids; empty when none were given.
    ''' </summary>
    Private msFieldsChanged As String = ""

    ''' <summary>规则执行时的说明文字</summary>
    Public Class DebugInfo
        Public Message As String = ""
    End Class

    ''' <summary>由模板建立表单：单元格、本地库中的数据、全部公式和条件格式</summary>
    ''' <param name="bShowData">False 时（没有带入数据的新表单）只读入 sFieldsChanged 中的字段</param>
    Public Sub New(ByVal tpRoot As XmlElement, ByRef bookProp As BookProp, ByRef conn As connInfo, ByVal printProp As String, ByVal inputsRoot As XmlElement,
            ByVal bShowData As Boolean, ByVal sFieldsChanged As String)
        Me.BookProp = bookProp
        mConn = conn
        msPrintProp = If(printProp, "")
        msFieldsChanged = If(sFieldsChanged, "")
        ' The rules always get an inputs element, created empty in the template's document when
        ' none is passed.
        If inputsRoot Is Nothing Then inputsRoot = tpRoot.OwnerDocument.CreateElement("allInputVars")
        moRulesInputsRoot = inputsRoot
        ' setNodes_ must come first: the cell array is built from the bk and ts nodes, and
        ' assigning moArrV builds moCalculator from the formatters set there.
        setNodes_(tpRoot)
        moArrV = makeArrV_()
        ' makeSheetInfo_ reads mArrV, so it has to follow the array.
        moSheetInfo = makeSheetInfo_()
        mbOpening = True
        ' A new form without passed data (bShowData False) fills only the fields listed in
        ' sFieldsChanged.
        showDataOnOpenCase_(Not bShowData)
        mbOpening = False
        ' Files are placed after the data, so they overwrite the value and text of their cells.
        showFilesOnOpenCase_()
        ' Every formula block with a deep attribute is queued, then all are calculated in one
        ' pass, followed by every group of condition formats.
        For Each rc As XmlElement In moFsRoot.SelectNodes("fm/rcs/rc[@deep]")
            queueBlock_(rc)
        Next
        CalFormulas()
        For Each fcs As XmlElement In moTpRoot.SelectNodes("WebContent/fcsall/fcs")
            moCalculator.calFormatConditions(fcs)
        Next
        ' Changes made while opening are not reported to the page, so the result set starts empty.
        mhResult.Clear()
    End Sub

    ''' <summary>从会话数据恢复表单</summary>
    ''' <param name="bResult">True 时计算结果记入 mhResult（ArrVResult），以回复页面</param>
    Public Sub New(ByRef conn As connInfo, ByVal bData As BookData, Optional ByVal bResult As Boolean = False)
        mConn = conn
        mbResult = bResult
        BookProp = bData.thisBook
        Dim doc As New XmlDocument
        ' The template is kept encrypted in the session data and decrypted here, while the input
        ' variables are kept as plain XML.
        doc.LoadXml(PubWeb.Decrypt(bData.TpXml))
        If Not String.IsNullOrEmpty(bData.InputVars) Then
            Dim inDoc As New XmlDocument
            inDoc.LoadXml(bData.InputVars)
            moRulesInputsRoot = inDoc.DocumentElement
        Else
            moRulesInputsRoot = doc.CreateElement("allInputVars")
        End If
        msPrintProp = PubWeb.Decrypt(bData.printProp)
        setNodes_(doc.DocumentElement)
        ' The cell array is taken from the session data as it is; assigning it also rebuilds
        ' moCalculator over it.
        moArrV = bData.ArrV
        ' Sheet info is not stored in the session; it is derived again from the array.
        moSheetInfo = makeSheetInfo_()
    End Sub

    Public Property moArrV() As ArrayList
        Get
            Return mArrV
        End Get
        Set(ByVal value As ArrayList)
            mArrV = value
            ' The calculator keeps the array it was given, so a new array needs a new calculator;
            ' moFormat must already exist when this runs.
            moCalculator = New ESCalculator(moTpRoot, mArrV, moFormat, moIfFormat)
        End Set
    End Property

    Public ReadOnly Property ArrV() As ArrayList
        Get
            Return mArrV
        End Get
    End Property

    ''' <summary>变化了的单元格（每个 Hashtable 有 t、r、c）</summary>
    Public ReadOnly Property ArrVResult() As ArrayList
        Get
            ' A new list of the changed cells, one Hashtable each, in hashtable order rather than
            ' cell order.
            Return New ArrayList(mhResult.Values)
        End Get
    End Property

    Public ReadOnly Property NeedCalFormulas() As Boolean
        Get
            Return mhFormulaCells.Count > 0
        End Get
    End Property

    ''' <summary>把表单放入会话数据</summary>
    Public Sub toSession(ByRef bData As BookData)
        ' Template and print properties are encrypted for the session to match the decryption in
        ' the session constructor; bData.ArrV refers to the same ArrayList, not a copy.
        If moTpRoot IsNot Nothing Then bData.TpXml = PubWeb.Encrypt(moTpRoot.OuterXml)
        If moRulesInputsRoot IsNot Nothing Then bData.InputVars = moRulesInputsRoot.OuterXml
        bData.ArrV = moArrV
        bData.printProp = PubWeb.Encrypt(msPrintProp)
        bData.thisBook = BookProp
    End Sub

    Private Sub setNodes_(ByVal tpRoot As XmlElement)
        moTpRoot = tpRoot
        ' Nodes missing from the template leave their field Nothing, except fs, which is created
        ' below.
        moTsNode = tpRoot.SelectSingleNode("ts")
        moBkRoot = tpRoot.SelectSingleNode("WebContent/bk")
        moChartsRoot = tpRoot.SelectSingleNode("WebContent/charts")
        moFsRoot = tpRoot.SelectSingleNode("WebContent/fs")
        If moFsRoot Is Nothing Then
            ' ESCalculator 要求有公式节点
            moFsRoot = tpRoot.OwnerDocument.CreateElement("fs")
            ' The new fs node is appended under WebContent, which must exist.
            tpRoot.SelectSingleNode("WebContent").AppendChild(moFsRoot)
        End If
        moStsRoot = tpRoot.SelectSingleNode("WebContent/sts")
        moFcsAllRoot = tpRoot.SelectSingleNode("WebContent/fcsall")
        moDvsAllRoot = tpRoot.SelectSingleNode("WebContent/dvsall")
        moCssNode = tpRoot.SelectSingleNode("WebContent/css")
        ' Two separate formatters over the same styles; moIfFormat is used only by the calculator.
        moFormat = New ESFormat(moStsRoot)
        moIfFormat = New ESFormat(moStsRoot)
    End Sub

    Private Shared Function intAtt(ByVal e As XmlElement, ByVal name As String, Optional ByVal defaultV As Integer = 0) As Integer
        Dim s As String = e.GetAttribute(name)
        ' A missing or empty attribute gives the default; any other text must convert with CInt,
        ' for example "12" gives 12.
        Return If(s = "", defaultV, CInt(s))
    End Function

    ''' <summary>由 bk（表页、行高列宽、固定文字、合并）和 ts（字段）建立单元格</summary>
    Private Function makeArrV_() As ArrayList
        Dim arr As New ArrayList
        For Each sh As XmlElement In moBkRoot.SelectNodes("sh")
            ' The last row index is r1+rn-1: with r1 1 and rn 20 rows run up to 20, and with index
            ' 0 as the size row the sheet list holds 21 rows.
            Dim rows As Integer = intAtt(sh, "r1", 1) + intAtt(sh, "rn") - 1
            Dim cols As Integer = intAtt(sh, "c1", 1) + intAtt(sh, "cn") - 1
            Dim sheet As New ArrayList
            For r As Integer = 0 To rows
                Dim row As New ArrayList
                For c As Integer = 0 To cols
                    row.Add(New Hashtable)
                Next
                sheet.Add(row)
            Next
            ' Row 0 holds only widths: a column without an entry gets 38px for column 0 and 54pt
            ' for the others.
            For c As Integer = 0 To cols
                Dim w As XmlElement = sh.SelectSingleNode("cols/c[@i=" & c & "]")
                sheet(0)(c)("width") = If(w Is Nothing, If(c = 0, "38px", "54pt"), w.GetAttribute("w"))
            Next
            ' Column 0 of every row holds its height, 18pt when the row has no entry.
            For r As Integer = 0 To rows
                Dim h As XmlElement = sh.SelectSingleNode("rows/r[@i=" & r & "]")
                sheet(r)(0)("height") = If(h Is Nothing, "18pt", h.GetAttribute("h"))
            Next
            For Each ce As XmlElement In sh.SelectNodes("cells/c")
                Dim r As Integer = intAtt(ce, "r"), c As Integer = intAtt(ce, "c")
                Dim h As Hashtable = sheet(r)(c)
                ' Fixed cells get the same string as value and text; their r and c must fall
                ' inside the sheet.
                If ce.HasAttribute("v") Then
                    h("v") = ce.GetAttribute("v")
                    h("txt") = ce.GetAttribute("v")
                End If
                If ce.GetAttribute("xl") <> "" Then h("css") = ce.GetAttribute("xl")
                Dim rs As Integer = intAtt(ce, "rs", 1), cs As Integer = intAtt(ce, "cs", 1)
                If rs > 1 Then h("rowSpan") = rs
                If cs > 1 Then h("colSpan") = cs
                ' Every cell covered by a merge except the top-left is marked sHide and points
                ' back through mr and mc; for example rs 2, cs 2 at (3,4) hides (3,5), (4,4) and
                ' (4,5).
                For i As Integer = r To r + rs - 1
                    For j As Integer = c To c + cs - 1
                        If i = r And j = c Then Continue For
                        Dim hc As Hashtable = sheet(i)(j)
                        hc("s") = CInt(editStyle.sHide)
                        hc("mr") = r
                        hc("mc") = c
                    Next
                Next
            Next
            arr.Add(sheet)
        Next
        ' Fields are laid over the cells after the fixed content; sh is 1-based in the XML, hence
        ' the -1.
        For Each f As XmlElement In moTsNode.SelectNodes("t/f")
            Dim sheet As ArrayList = arr(intAtt(f, "sh") - 1)
            For r As Integer = intAtt(f, "r1") To intAtt(f, "r2")
                For c As Integer = intAtt(f, "c1") To intAtt(f, "c2")
                    Dim h As Hashtable = sheet(r)(c)
                    h("fid") = f.GetAttribute("i")
                    h("bt") = intAtt(f, "bt")
                    ' LinkFlds is a comma list; wrapping both sides in commas matches whole ids
                    ' only, so id 1 does not match 12.
                    If ("," & BookProp.LinkFlds & ",").Contains("," & f.GetAttribute("i") & ",") Then h("link") = f.GetAttribute("i")
                    ' A cell hidden by a merge keeps its sHide style; any other cell takes the
                    ' field's edit style.
                    If Not h.ContainsKey("s") Then h("s") = intAtt(f, "s")
                    If f.GetAttribute("xl") <> "" Then h("css") = f.GetAttribute("xl")
                Next
            Next
        Next
        ' 锁定公式时，公式单元格不可编辑
        If BookProp.LockFormula Then
            ' Only cells whose style reads as 0 or more are switched to disableEdit; negative
            ' styles are kept.
            For Each rc As XmlElement In moFsRoot.SelectNodes("fm/rcs/rc")
                For r As Integer = intAtt(rc, "r1") To intAtt(rc, "r2")
                    For c As Integer = intAtt(rc, "c1") To intAtt(rc, "c2")
                        Dim h As Hashtable = arr(intAtt(rc, "sh") - 1)(r)(c)
                        If CInt(PubWeb.getProp(h, "s", 0)) >= 0 Then h("s") = CInt(editStyle.disableEdit)
                    Next
                Next
            Next
        End If
        Return arr
    End Function

    Private Function makeSheetInfo_() As ArrayList
        Dim info As New ArrayList
        Dim i As Integer = 0
        For Each sh As XmlElement In moBkRoot.SelectNodes("sh")
            Dim h As New Hashtable
            ' Gridlines and headers are shown unless the attribute is "0"; a sheet is hidden only
            ' when hide is "1".
            h("DisplayGridline") = sh.GetAttribute("gl") <> "0"
            h("DisplayHeader") = sh.GetAttribute("hd") <> "0"
            h("isHide") = sh.GetAttribute("hide") = "1"
            ' Assumes the bk sheets are in the same order as mArrV, as they are when makeArrV_
            ' built the array from the same node list.
            h("rows") = mArrV(i).Count - 1
            h("cols") = mArrV(i)(0).Count - 1
            info.Add(h)
            i += 1
        Next
        Return info
    End Function

    ''' <summary>设置一个单元格的值，并按字段格式得到显示文字</summary>
    Private Sub setCellV_(ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal v As String)
        Dim h As Hashtable = mArrV(sh - 1)(r)(c)
        Dim txt As String = ""
        ' The display text comes from the formatter, given the field id and the value; a cell with
        ' no field passes an empty id.
        moFormat.getValByStyle(CStr(PubWeb.getProp(h, "fid", "")), v, txt)
        h("v") = v
        h("txt") = txt
    End Sub

    ''' <summary>表格 t 的行数（t@s 2）或列数（3），其他表格为 1</summary>
    Private Shared Function lines_(ByVal t As XmlElement) As Integer
        ' An expanding table counts its span as lines, for example r1 5 to r2 9 gives 5; every
        ' other style counts as one line.
        Select Case intAtt(t, "s")
            Case esTabStyle.ExpandVertical : Return intAtt(t, "r2") - intAtt(t, "r1") + 1
            Case esTabStyle.ExpandHorizontal : Return intAtt(t, "c2") - intAtt(t, "c1") + 1
        End Select
        Return 1
    End Function

    ''' <summary>字段 f 在表格第 n 行（列）的单元格</summary>
    Private Shared Sub fieldCell_(ByVal f As XmlElement, ByVal n As Integer, ByRef r As Integer, ByRef c As Integer)
        r = intAtt(f, "r1")
        c = intAtt(f, "c1")
        Select Case intAtt(CType(f.ParentNode, XmlElement), "s")
            Case esTabStyle.ExpandVertical : r += n - 1
            Case esTabStyle.ExpandHorizontal : c += n - 1
        End Select
    End Sub

    Private Function localCmd_(ByVal sql As String, ByVal ParamArray args() As Object) As Mono.Data.Sqlite.SqliteCommand
        Dim cmd As Mono.Data.Sqlite.SqliteCommand = mConn.conn.NewCommand(sql)
        For i As Integer = 0 To args.Length - 1
            ' Arguments are bound by position as @p0, @p1 and so on, and Nothing becomes DBNull so
            ' it is stored as SQL NULL; table names cannot be parameters, so callers build them
            ' into the text.
            cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' 把本地库中表单 kk 的数据放入单元格（行数多于模板的表格先扩展）。bOnlyChanged 时只放
    ''' 新表单已填入的字段（sFieldsChanged）。
    ''' </summary>
    Public Sub showDataOnOpenCase_(ByVal bOnlyChanged As Boolean)
        ' The surrounding commas let ids be matched whole below.
        Dim sOnly As String = "," & msFieldsChanged & ","
        For Each t As XmlElement In moTsNode.SelectNodes("t")
            Dim rows As New DataTable
            Using cmd As Mono.Data.Sqlite.SqliteCommand = localCmd_("select * from T" & intAtt(t, "i") & " where kk = @p0 order by rowNo", BookProp.kk),
                    rd As Mono.Data.Sqlite.SqliteDataReader = cmd.ExecuteReader()
                rows.Load(rd)
            End Using
            ' A table with no stored rows keeps what the template gives it.
            If rows.Rows.Count = 0 Then Continue For
            ' The highest rowNo decides how many lines are needed; an expanding table that is too
            ' short first grows after its last line, for example 3 template lines and a highest
            ' rowNo of 5 insert 2.
            Dim need As Integer = CInt(rows.Compute("max(rowNo)", ""))
            If need > lines_(t) And intAtt(t, "s") = esTabStyle.ExpandVertical Then
                expandForm("r", need - lines_(t), intAtt(t, "r2"), t)
            ElseIf need > lines_(t) And intAtt(t, "s") = esTabStyle.ExpandHorizontal Then
                expandForm("c", need - lines_(t), intAtt(t, "c2"), t)
            End If
            For Each row As DataRow In rows.Rows
                Dim n As Integer = CInt(row("rowNo"))
                ' Stored rows past the table's lines, which can happen for tables that do not
                ' expand, are skipped.
                If n > lines_(t) Then Continue For
                For Each f As XmlElement In t.SelectNodes("f")
                    Dim col As String = "F" & f.GetAttribute("i")
                    ' Fields without a column in the stored table stay as the template has them.
                    If Not rows.Columns.Contains(col) Then Continue For
                    If bOnlyChanged AndAlso sOnly.IndexOf("," & f.GetAttribute("i") & ",") < 0 Then Continue For
                    Dim r, c As Integer
                    fieldCell_(f, n, r, c)
                    ' A NULL column becomes an empty value.
                    setCellV_(intAtt(f, "sh"), r, c, If(IsDBNull(row(col)), "", CStr(row(col))))
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' 把本地库中表单 kk 的图片（case_pic）和文件（case_link，网址除外）放入其单元格（sh 1 起，r、c 为 ArrV 的行列；单条记录表的字段在其现在的单元格）：
    ''' 图片 bt 为 editType.Image、src 为 chart 目录中的文件名，文件 bt 为 editType.Link、src 为 "../chart/" 加文件名；
    ''' v、txt 为图片的文件名或文件的显示名。重画时也这样放，本地库中已删去的图片、文件离开其单元格（单元格随之为空）。
    ''' </summary>
    Private Sub showFilesOnOpenCase_()
        ' Every field cell holding a file (one with src) first gets its field's basic type back
        ' and an empty value and text, so files removed from the database vanish on redraw.
        For Each sheet As ArrayList In mArrV
            For Each row As ArrayList In sheet
                For Each h As Hashtable In row
                    Dim fld As XmlElement = If(h.ContainsKey("src") AndAlso h.ContainsKey("fid"), moTsNode.SelectSingleNode("t/f[@i='" & CStr(h("fid")) & "']"), Nothing)
                    If fld IsNot Nothing Then h.Remove("src") : h("bt") = intAtt(fld, "bt") : h("v") = "" : h("txt") = ""
                Next
            Next
        Next
        For Each tb As String In {"case_pic", "case_link"}
            Dim rows As New DataTable
            ' Rows whose path is empty or NULL are ignored.
            Using cmd As Mono.Data.Sqlite.SqliteCommand = localCmd_("select * from " & tb & " where kk = @p0 and ifnull(path, '') <> ''", BookProp.kk),
                    rd As Mono.Data.Sqlite.SqliteDataReader = cmd.ExecuteReader()
                rows.Load(rd)
            End Using
            For Each row As DataRow In rows.Rows
                Dim r As Integer = CInt(row("r")), c As Integer = CInt(row("c"))
                Dim fld As XmlElement = moTsNode.SelectSingleNode("t/f[@i='" & row("rtfId").ToString() & "']")
                ' When the field's table style is below ExpandVertical, the stored r and c are
                ' replaced by the field's current cell, so the file follows the field; otherwise
                ' the stored position is used as it is.
                If fld IsNot Nothing AndAlso intAtt(CType(fld.ParentNode, XmlElement), "s") < esTabStyle.ExpandVertical Then fieldCell_(fld, 1, r, c)
                Dim h As Hashtable = mArrV(CInt(row("sh")) - 1)(r)(c)
                ' Only the name after the last / or \ is kept, for example a/b\c.png gives c.png.
                Dim f As String = CStr(row("path")).Substring(CStr(row("path")).LastIndexOfAny({"/"c, "\"c}) + 1)
                h("bt") = If(tb = "case_pic", CInt(editType.Image), CInt(editType.Link))
                h("src") = If(tb = "case_pic", f, "../chart/" & f)
                h("v") = If(tb = "case_pic", f, CStr(row("display")))
                h("txt") = h("v")
            Next
        Next
    End Sub

    ''' <summary>把单元格中的数据写入本地库的表单 kk（表 T&lt;表号&gt;，每行（列）一条）</summary>
    Public Function xl_2_localDb() As Boolean
        Try
            mConn.conn.BeginTrans(Nothing)
            Try
                For Each t As XmlElement In moTsNode.SelectNodes("t")
                    Dim tn As String = "T" & intAtt(t, "i")
                    ' Each table's rows of this form are deleted and written again, one insert per
                    ' line, all inside one transaction.
                    localCmd_("delete from " & tn & " where kk = @p0", BookProp.kk).ExecuteNonQuery()
                    Dim flds As XmlNodeList = t.SelectNodes("f")
                    For n As Integer = 1 To lines_(t)
                        ' Columns are named F plus the field id, and parameters are numbered after
                        ' kk and rowNo, so the first field binds as @p2.
                        Dim names As String = "kk, rowNo", vals As String = "@p0, @p1"
                        Dim args As New ArrayList From {BookProp.kk, n}
                        For Each f As XmlElement In flds
                            Dim r, c As Integer
                            fieldCell_(f, n, r, c)
                            names &= ", F" & intAtt(f, "i")
                            vals &= ", @p" & args.Count
                            args.Add(CStr(PubWeb.getProp(mArrV(intAtt(f, "sh") - 1)(r)(c), "v", "")))
                        Next
                        localCmd_("insert into " & tn & " (" & names & ") values (" & vals & ")", args.ToArray()).ExecuteNonQuery()
                    Next
                Next
            Finally
                mConn.conn.CommitTrans(Nothing)
            End Try
            Return True
        Catch ex As Exception
            ErrDescription = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 检查必填字段（err "*"）、数字字段（"#"）与日期字段（"d"）；明细表只查有数据的行。arrErrSpec 得到每个
    ''' 出错的单元格（t 0 起表页、r、c、err），bOk 是否全部通过，iErrSheetNo 第一个出错的表页。
    ''' </summary>
    Public Function ValidNotNull_(ByRef bOk As Boolean, ByRef iErrSheetNo As Integer, ByVal arrErrSpec As ArrayList) As Boolean
        Try
            For Each t As XmlElement In moTsNode.SelectNodes("t")
                Dim flds As XmlNodeList = t.SelectNodes("f")
                For n As Integer = 1 To lines_(t)
                    ' A line of a single-line table is always checked; a line of an expanding
                    ' table is checked only once one of its fields has a value, so empty lines
                    ' pass.
                    Dim anyV As Boolean = (intAtt(t, "s") <> esTabStyle.ExpandVertical And intAtt(t, "s") <> esTabStyle.ExpandHorizontal)
                    Dim errs As New ArrayList
                    For Each f As XmlElement In flds
                        Dim r, c As Integer
                        fieldCell_(f, n, r, c)
                        Dim v As String = CStr(PubWeb.getProp(mArrV(intAtt(f, "sh") - 1)(r)(c), "v", ""))
                        Dim sErr As String = ""
                        ' An empty field with nn "1" gets "*"; a filled field of basic type 1 that
                        ' is not numeric gets "#", and one of type 3 that is not a date gets "d".
                        If v = "" Then
                            If f.GetAttribute("nn") = "1" Then sErr = "*"
                        Else
                            anyV = True
                            If intAtt(f, "bt") = 1 AndAlso Not IsNumeric(v) Then sErr = "#"
                            If intAtt(f, "bt") = 3 AndAlso Not IsDate(v) Then sErr = "d"
                        End If
                        If sErr <> "" Then errs.Add(New Hashtable From {{"t", intAtt(f, "sh") - 1}, {"r", r}, {"c", c}, {"err", sErr}})
                    Next
                    ' A line's errors are kept only when the line counts, as decided by anyV.
                    If anyV Then arrErrSpec.AddRange(errs)
                Next
            Next
            bOk = arrErrSpec.Count = 0
            ' The first error's sheet (0-based) is reported; errors are in table and line order,
            ' so this is the sheet of the first table with an error, not necessarily the lowest
            ' sheet. The return value only tells whether the check ran; bOk carries the outcome.
            If Not bOk Then iErrSheetNo = CInt(CType(arrErrSpec(0), Hashtable)("t"))
            Return True
        Catch ex As Exception
            ErrDescription = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' 记录 XML（见类的说明）。tpRoot 为 Nothing 时用本表单的模板；bFull 时带下拉选项、链接和图片；
    ''' iSheetNo &gt; 0 时只含该表页（1 起）的表格。出错时 hasErr 为 True，返回空串。
    ''' </summary>
    Public Function makeRcXml(ByVal tpRoot As XmlElement, ByVal bFull As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean, ByRef hasErr As Boolean,
            Optional ByVal i6 As Integer = -1, Optional ByVal o7 As Object = Nothing, Optional ByVal b8 As Boolean = False, Optional ByVal iSheetNo As Integer = -1,
            Optional ByVal rm As System.Resources.ResourceManager = Nothing) As String
        Try
            If tpRoot Is Nothing Then tpRoot = moTpRoot
            Dim doc As New XmlDocument
            Dim rc As XmlElement = doc.CreateElement("rc")
            doc.AppendChild(rc)
            rc.SetAttribute("rtId", BookProp.RtId)
            rc.SetAttribute("kk", BookProp.kk)
            Dim d As XmlElement = rc.AppendChild(doc.CreateElement("d"))
            For Each t As XmlElement In tpRoot.SelectNodes("ts/t")
                ' Tables are filtered by their sh attribute; the default -1, or 0, keeps all of
                ' them.
                If iSheetNo > 0 AndAlso intAtt(t, "sh") <> iSheetNo Then Continue For
                Dim te As XmlElement = d.AppendChild(doc.CreateElement("t"))
                te.SetAttribute("i", t.GetAttribute("i"))
                te.SetAttribute("rn", lines_(t))
                For n As Integer = 1 To lines_(t)
                    Dim re As XmlElement = te.AppendChild(doc.CreateElement("r"))
                    re.SetAttribute("n", n)
                    For Each f As XmlElement In t.SelectNodes("f")
                        Dim r, c As Integer
                        fieldCell_(f, n, r, c)
                        Dim h As Hashtable = mArrV(intAtt(f, "sh") - 1)(r)(c)
                        ' The cell's value is set again through setCellV_ so its text is
                        ' reformatted before both are read.
                        setCellV_(intAtt(f, "sh"), r, c, CStr(PubWeb.getProp(h, "v", "")))
                        Dim fe As XmlElement = re.AppendChild(doc.CreateElement("f"))
                        fe.SetAttribute("i", f.GetAttribute("i"))
                        fe.SetAttribute("s", f.GetAttribute("s"))
                        fe.SetAttribute("bt", f.GetAttribute("bt"))
                        fe.SetAttribute("v", CStr(PubWeb.getProp(h, "v", "")))
                        ' txt is written only when it differs from v, so a plain value carries a
                        ' single attribute.
                        If CStr(PubWeb.getProp(h, "txt", "")) <> fe.GetAttribute("v") Then fe.SetAttribute("txt", CStr(PubWeb.getProp(h, "txt", "")))
                    Next
                Next
            Next
            If bFull Then
                ' Options are grouped by sn, each group written as one ops element with one o per
                ' option.
                Dim ops As Hashtable = localDB.getOpsHash(mConn.conn, BookProp.kk)
                For Each sn As Object In ops.Keys
                    Dim oe As XmlElement = d.AppendChild(doc.CreateElement("ops"))
                    oe.SetAttribute("sn", CStr(sn))
                    For Each o As Object In CType(ops(sn), ArrayList)
                        oe.AppendChild(doc.CreateElement("o")).InnerText = CStr(o)
                    Next
                Next
                localDB.appendCaseFiles(rc.AppendChild(doc.CreateElement("links")), mConn.conn, "case_link", "link", BookProp.kk)
                localDB.appendCaseFiles(rc.AppendChild(doc.CreateElement("pics")), mConn.conn, "case_pic", "pic", BookProp.kk)
            End If
            Return rc.OuterXml
        Catch ex As Exception
            hasErr = True
            ErrDescription = ex.Message
            Return ""
        End Try
    End Function

    ''' <summary>计算 mhFormulaCells 中的公式（按深度），结果记入 mhResult</summary>
    Public Sub CalFormulas()
        ' Results go into mhResult only when mbResult is set; the queue is then emptied so the
        ' next call starts fresh.
        moCalculator.doCalculate(mhFormulaCells, If(mbResult, mhResult, Nothing))
        mhFormulaCells.Clear()
    End Sub

    ''' <summary>把一个公式块（rc）的单元格加入待计算的公式</summary>
    Private Sub queueBlock_(ByVal rc As XmlElement)
        ' Blocks without deep are not queued; every cell of a block gets its own depth, keyed by
        ' sheet, row and column through joinId.
        If Not rc.HasAttribute("deep") Then Exit Sub
        For r As Integer = intAtt(rc, "r1") To intAtt(rc, "r2")
            For c As Integer = intAtt(rc, "c1") To intAtt(rc, "c2")
                mhFormulaCells(PubWeb.joinId(intAtt(rc, "sh"), r, c)) = ESCalculator.getFormulaDeep(r, c, rc)
            Next
        Next
    End Sub

    ''' <summary>页面输出前：本地库中的图片、文件放入其单元格，字段单元格的显示文字由其值重新得出，更新各表页的行列数</summary>
    Public Sub MakeArrv_PreRender()
        ' Files are placed first, then every cell with both a field and a value gets its text
        ' formatted again from that value.
        showFilesOnOpenCase_()
        For i As Integer = 0 To mArrV.Count - 1
            For Each row As ArrayList In mArrV(i)
                For Each h As Hashtable In row
                    If h.ContainsKey("fid") AndAlso h.ContainsKey("v") Then
                        Dim txt As String = ""
                        moFormat.getValByStyle(CStr(h("fid")), CStr(h("v")), txt)
                        h("txt") = txt
                    End If
                Next
            Next
            ' The counts are refreshed because inserted and deleted rows and columns change the
            ' array size.
            moSheetInfo(i)("rows") = mArrV(i).Count - 1
            moSheetInfo(i)("cols") = mArrV(i)(0).Count - 1
        Next
    End Sub

    Private Shared Function sheetOf_(ByVal e As XmlElement) As Integer
        ' Walks up from the node itself to the first element with sh or sheet; 0 when none is
        ' found, which matches no sheet since sheets start at 1.
        While e IsNot Nothing
            If e.GetAttribute("sh") <> "" Then Return CInt(e.GetAttribute("sh"))
            If e.GetAttribute("sheet") <> "" Then Return CInt(e.GetAttribute("sheet"))
            e = TryCast(e.ParentNode, XmlElement)
        End While
        Return 0
    End Function

    ''' <summary>
    ''' 在表页 sh 的行（sDim "r"）或列（"c"）上移动模板中的区域：fRange 给出区域 (a, b) 的新位置，
    ''' fPoint 给出单个位置的新值（-1 为删去）。随行滑动的参数区域（pc 的 r1_n 等）跟随所属公式块。
    ''' 返回位置变了的公式块。
    ''' </summary>
    Private Function moveRanges_(ByVal sDim As String, ByVal sh As Integer, ByVal fRange As Func(Of Long, Long, Long()), ByVal fPoint As Func(Of Long, Long)) As List(Of XmlElement)
        ' Rows use r1 and r2, columns c1 and c2.
        Dim a1 As String = sDim & "1", a2 As String = sDim & "2"
        Dim blocks As New Dictionary(Of XmlElement, Long())
        Dim changed As New List(Of XmlElement)
        Dim nodes As New List(Of XmlElement)
        ' The matches are copied into a list first so that nodes can be removed inside the loops
        ' below.
        For Each e As XmlElement In moTpRoot.SelectNodes("ts//*[@" & a1 & "] | WebContent/fs//*[@" & a1 & "] | WebContent/fcsall//*[@" & a1 & "] | WebContent/dvsall//*[@" & a1 & "] | WebContent/charts//*[@" & a1 & "]")
            nodes.Add(e)
        Next
        For Each e As XmlElement In nodes
            ' Sliding parameter ranges (those with an _n attribute) wait for the second pass;
            ' nodes on other sheets are left untouched.
            If e.HasAttribute(a1 & "_n") OrElse sheetOf_(e) <> sh Then Continue For
            ' A node without the end attribute is the single position a..a.
            Dim a As Long = CLng(e.GetAttribute(a1)), b As Long = If(e.HasAttribute(a2), CLng(e.GetAttribute(a2)), a)
            Dim nr() As Long = fRange(a, b)
            ' An end before the start means the whole range was deleted.
            If nr(1) < nr(0) Then
                ' 整个删去的区域随之去掉：表格、字段、公式块，条件格式与数据有效性连同其区域
                Dim gone As XmlElement = If(e.Name = "rng", e.ParentNode, e)
                ' Tables, fields and formula blocks are removed themselves; a rng removes its
                ' parent along with it.
                If e.Name = "t" OrElse e.Name = "f" OrElse e.Name = "rc" OrElse e.Name = "rng" Then gone.ParentNode.RemoveChild(gone) : Continue For
                ' Any other node is kept and shrinks to the single position nr(0).
                nr(1) = nr(0)
            End If
            e.SetAttribute(a1, nr(0))
            If e.HasAttribute(a2) Then e.SetAttribute(a2, nr(1))
            ' Each block's start and end shifts are kept for the parameter ranges that slide with
            ' it; a block moved from 5..9 to 7..11 stores {2, 2}.
            If e.Name = "rc" OrElse e.Name = "rng" Then blocks(e) = {nr(0) - a, nr(1) - b}
            ' Only formula blocks that moved or changed size are returned for recalculation.
            If e.Name = "rc" AndAlso (nr(0) <> a OrElse nr(1) <> b) Then changed.Add(e)
        Next
        For Each e As XmlElement In nodes
            If Not e.HasAttribute(a1 & "_n") Then Continue For
            ' A sliding range belongs to the rc that is its parent, or else to the rng found three
            ' levels up; when that block did not move, the shift is zero.
            Dim block As XmlElement = If(e.ParentNode.Name = "rc", e.ParentNode, e.ParentNode.ParentNode.ParentNode.SelectSingleNode("rng"))
            Dim delta() As Long = Nothing
            If block Is Nothing OrElse Not blocks.TryGetValue(block, delta) Then delta = {0, 0}
            For Each k As String In {a1, a2}
                Dim v As Long = CLng(e.GetAttribute(k)), vn As Long = CLng(e.GetAttribute(k & "_n"))
                ' While the start is below its _n end, the pair slides by the block's two shifts;
                ' when it is not, the position on this sheet is mapped like a one-line range and
                ' both attributes get the same new value.
                If v < vn Then
                    e.SetAttribute(k, v + delta(0))
                    e.SetAttribute(k & "_n", vn + delta(1))
                ElseIf sheetOf_(e) = sh Then
                    v = fRange(v, v)(0)
                    e.SetAttribute(k, v)
                    e.SetAttribute(k & "_n", v)
                End If
            Next
        Next
        ' 表页的行高列宽与固定单元格
        Dim shNode As XmlElement = moBkRoot.SelectSingleNode("sh[@i=" & sh & "]")
        Dim fixed As New List(Of XmlElement)
        For Each e As XmlElement In shNode.SelectNodes(If(sDim = "r", "rows/r", "cols/c") & " | cells/c")
            fixed.Add(e)
        Next
        For Each e As XmlElement In fixed
            Dim k As String = If(e.ParentNode.Name = "cells", sDim, "i")
            Dim v As Long = fPoint(CLng(e.GetAttribute(k)))
            If v < 0 Then e.ParentNode.RemoveChild(e) Else e.SetAttribute(k, v)
        Next
        Return changed
    End Function

    ''' <summary>单元格的格式拷贝（bCopyValue 时连同值）</summary>
    Private Shared Function cloneCell_(ByVal h As Hashtable, ByVal bCopyStyle As Boolean, ByVal bCopyValue As Boolean) As Hashtable
        Dim n As New Hashtable
        ' Field id, basic type and sizes are always copied; s and css only with bCopyStyle.
        For Each k As String In {"fid", "bt", "s", "css", "width", "height"}
            If h.ContainsKey(k) AndAlso (bCopyStyle OrElse k = "fid" OrElse k = "bt" OrElse k = "width" OrElse k = "height") Then n(k) = h(k)
        Next
        ' A copy of a cell hidden by a merge does not inherit sHide, so the new cell is shown.
        If CInt(PubWeb.getProp(n, "s", 0)) = editStyle.sHide Then n.Remove("s")
        If bCopyValue Then
            If h.ContainsKey("v") Then n("v") = h("v")
            If h.ContainsKey("txt") Then n("txt") = h("txt")
        End If
        Return n
    End Function

    Private Sub resizeSheet_(ByVal sh As Integer, ByVal sDim As String)
        Dim shNode As XmlElement = moBkRoot.SelectSingleNode("sh[@i=" & sh & "]")
        If sDim = "r" Then
            ' rn and cn are derived back from the array: with r1 1 and 21 rows including index 0,
            ' rn becomes 20, the inverse of makeArrV_.
            shNode.SetAttribute("rn", mArrV(sh - 1).Count - intAtt(shNode, "r1", 1))
        Else
            shNode.SetAttribute("cn", mArrV(sh - 1)(0).Count - intAtt(shNode, "c1", 1))
        End If
        If moSheetInfo IsNot Nothing Then
            moSheetInfo(sh - 1)("rows") = mArrV(sh - 1).Count - 1
            moSheetInfo(sh - 1)("cols") = mArrV(sh - 1)(0).Count - 1
        End If
    End Sub

    ''' <summary>
    ''' 在表格 tNode 中第 lLast 行（sDim "r"）或列（"c"）之后插入 lCount 行（列）：模板中其后的区域下移，
    ''' 包含插入处的区域（及止于表格末行的区域在末行后插入时）扩大；新行取相邻行的格式（bCopyStyle）。
    ''' 位置变了的公式随即计算；单元格中的图片、文件随之移动（打开记录时除外：其位置已是存下时的）。
    ''' </summary>
    Public Sub expandForm(ByVal sDim As String, ByVal lCount As Long, ByVal lLast As Long, ByVal tNode As XmlElement, Optional ByVal bCopyStyle As Boolean = True, Optional ByVal bCopyValue As Boolean = False)
        ' A zero or negative count does nothing.
        If lCount <= 0 Then Exit Sub
        Dim sh As Integer = intAtt(tNode, "sh")
        ' p is the first new index: inserting 2 rows after row 9 gives p 10 and n 2.
        Dim p As Long = lLast + 1, n As Long = lCount
        Dim tA As Long = intAtt(tNode, sDim & "1"), tB As Long = intAtt(tNode, sDim & "2")
        Dim fRange As Func(Of Long, Long, Long()) =
            Function(a As Long, b As Long) As Long()
                ' A range ending at the table's last line when inserting right after it, or
                ' starting at the table's first line when inserting there, grows by n; with table
                ' rows 5..9 and an insert of 2 after 9, a field 5..9 becomes 5..11.
                If (p = tB + 1 AndAlso b = tB AndAlso a >= tA) OrElse (p = tA AndAlso a = tA AndAlso b <= tB) Then Return {a, b + n}
                ' Ranges at or after p move by n, a range spanning p grows by n, and ranges before
                ' p stay.
                If a >= p Then Return {a + n, b + n}
                If p <= b Then Return {a, b + n}
                Return {a, b}
            End Function
        ' Fixed positions at or after p shift by n.
        Dim changed As List(Of XmlElement) = moveRanges_(sDim, sh, fRange, Function(x As Long) If(x >= p, x + n, x))
        Dim sheet As ArrayList = mArrV(sh - 1)
        ' New lines copy the line before p, or line p itself when inserting at the table's first
        ' line.
        Dim src As Integer = CInt(If(p > tA, p - 1, p))
        For k As Long = 1 To n
            If sDim = "r" Then
                Dim row As New ArrayList
                For Each h As Hashtable In sheet(src)
                    row.Add(cloneCell_(h, bCopyStyle, bCopyValue))
                Next
                ' Each copy is inserted at p, so existing rows from p onward move down one per
                ' pass.
                sheet.Insert(CInt(p), row)
            Else
                For Each row As ArrayList In sheet
                    row.Insert(CInt(p), cloneCell_(row(src), bCopyStyle, bCopyValue))
                Next
            End If
        Next
        resizeSheet_(sh, sDim)
        ' While opening, stored file positions already match the expanded form, so they are not
        ' moved.
        If Not mbOpening Then moveFiles_(sh, sDim, p, n)
        For Each rc As XmlElement In changed
            queueBlock_(rc)
        Next
        ' Moved formula blocks are queued and calculated right away.
        CalFormulas()
    End Sub

    ''' <summary>本地库中表单 kk 在表页 sh 第 a 行（sDim "r"）或列（"c"）起的图片、文件移动 n 行（列）；n 小于 0 时先删去 a 起 -n 行（列）中的</summary>
    Private Sub moveFiles_(ByVal sh As Integer, ByVal sDim As String, ByVal a As Long, ByVal n As Long)
        For Each tb As String In {"case_pic", "case_link"}
            ' With a negative n, files in the deleted span are removed first: a 4 and n -2 delete
            ' rows 4 and 5.
            If n < 0 Then localCmd_("delete from " & tb & " where kk = @p0 and sh = @p1 and " & sDim & " >= @p2 and " & sDim & " < @p3", BookProp.kk, sh, a, a - n).ExecuteNonQuery()
            ' Then every file from the first line past the span moves by n: after deletion from
            ' a-n (6 in that example) up by 2, after insertion from a down by n.
            localCmd_("update " & tb & " set " & sDim & " = " & sDim & " + @p3 where kk = @p0 and sh = @p1 and " & sDim & " >= @p2", BookProp.kk, sh, If(n < 0, a - n, a), n).ExecuteNonQuery()
        Next
    End Sub

    ''' <summary>
    ''' 删除表页 iSheet（0 起）从第 lAt 行（sDim "r"）或列（"c"）起的 lCount 行（列）：其后的区域上移，
    ''' 与之相交的区域缩小，整个删去的表格、字段、公式块、条件格式和数据有效性随之去掉。位置变了的公式随即计算，单元格中的图片、文件随之移动或去掉。
    ''' </summary>
    Public Sub delRC(ByVal sDim As String, ByVal lCount As Long, ByVal lAt As Long, ByVal o4 As Object, ByVal iSheet As Integer, ByVal iCurR As Integer, ByVal iCurC As Integer)
        ' iSheet is 0-based while the template's sh is 1-based.
        Dim sh As Integer = iSheet + 1
        Dim sheet As ArrayList = mArrV(iSheet)
        ' last is the highest row or column index; index 0 holds sizes and cannot be deleted,
        ' which is why lAt must be at least 1.
        Dim last As Long = If(sDim = "r", sheet.Count, CType(sheet(0), ArrayList).Count) - 1
        If lAt < 1 OrElse lCount <= 0 OrElse lAt > last Then Exit Sub
        ' The span is clipped at the sheet end: deleting 5 rows from row 18 on a sheet whose last
        ' index is 20 removes 18..20, so n is 3.
        Dim d1 As Long = lAt, d2 As Long = Math.Min(lAt + lCount - 1, last), n As Long = d2 - d1 + 1
        Dim fRange As Func(Of Long, Long, Long()) =
            Function(a As Long, b As Long) As Long()
                ' Ranges before the span stay, those after it move back n, and overlapping ones
                ' lose the deleted part; a range inside the span ends before it starts and is
                ' removed, for example with span 4..6 a range 5..6 becomes 4..3 and 2..8 becomes
                ' 2..5.
                If b < d1 Then Return {a, b}
                If a > d2 Then Return {a - n, b - n}
                Dim na As Long = Math.Min(a, d1), nb As Long = If(b > d2, b - n, d1 - 1)
                Return {na, nb}
            End Function
        ' Fixed positions inside the span map to -1 and are removed.
        Dim changed As List(Of XmlElement) = moveRanges_(sDim, sh, fRange, Function(x As Long) If(x > d2, x - n, If(x >= d1, -1, x)))
        If sDim = "r" Then
            sheet.RemoveRange(CInt(d1), CInt(n))
        Else
            For Each row As ArrayList In sheet
                row.RemoveRange(CInt(d1), CInt(n))
            Next
        End If
        resizeSheet_(sh, sDim)
        ' File records in the span are deleted and later ones move back by the span's length.
        moveFiles_(sh, sDim, d1, -n)
        For Each rc As XmlElement In changed
            queueBlock_(rc)
        Next
        CalFormulas()
    End Sub
End Class
End Namespace
