' Recalculates formulas, conditional formats and data validations that are described in an XML
' template, working against an in-memory grid of cell hashtables. Callers first collect the
' affected cells. getNeedCalCellsByParam and its wrappers follow formula references recursively
' and build a table of cell key to depth. getFmtConditionByParam and getDataValidationByParam map
' cells to the fcs or dvs groups that govern them. doCalculate then evaluates the collected
' formulas in depth order, and appFmtCondition and appDataValidation re-evaluate the rules for the
' collected cells. Formula evaluation puts referenced cell values into the formula text, runs it
' through ESCal10.CalculatorClass, writes v and txt back into the grid, and reports changes
' through PubWeb into a result table.
Namespace ESWeb10
''' <summary>
''' One instance works over one template root and one grid; between calls it keeps no state except
''' the grid values and any r2 or c2 attributes it writes into the rng elements.
''' </summary>
Public Class ESCalculator
    ''' <summary>
    ''' Formatter applied to each recalculated formula value through getValByStyle, selected by the
    ''' cell's fid.
    ''' </summary>
    Private moFormat As ESFormat
    ''' <summary>
    ''' Second formatter, used only to re-render a cell whose conditional-format condition holds.
    ''' </summary>
    Private moIfFormat As ESFormat
    ''' <summary>
    ''' Grid indexed by sheet minus one, then row, then column; each element is a Hashtable with
    ''' keys such as v, txt, fid, s, css, mc and mr. Formulas read and write values here, so later
    ''' evaluations see earlier results.
    ''' </summary>
    Private moArrV As ArrayList
    Private moTpRoot As Xml.XmlElement
    ''' <summary>
    ''' Formula section: each fm/rcs/rc gives a host range on a sheet, and its pc children give the
    ''' ranges that formula reads.
    ''' </summary>
    Private moFsRoot As Xml.XmlElement
    ''' <summary>
    ''' Type section: t/f rectangles carry the bt code that decides how a cell value is written into
    ''' formula text and how the calculator is called.
    ''' </summary>
    Private moTsRoot As Xml.XmlElement
    Private moFcsAllRoot As Xml.XmlElement
    Private moDvsAllRoot As Xml.XmlElement


    ''' <summary>
    ''' Keeps the grid and formatter objects themselves rather than copies, so the values Calculate
    ''' writes are visible to the caller. The four sections are looked up once here, and the methods
    ''' that query them assume they are present.
    ''' </summary>
    Public Sub New(ByRef tpRoot As Xml.XmlElement, ByRef arrV As ArrayList, ByRef oESFormat As ESFormat, ByRef oIfESFormat As ESFormat)
        moArrV = arrV
        moFormat = oESFormat
        moIfFormat = oIfESFormat
        moTpRoot = tpRoot
        moFsRoot = tpRoot.SelectSingleNode("WebContent/fs")
        moTsRoot = tpRoot.SelectSingleNode("ts")
        moFcsAllRoot = tpRoot.SelectSingleNode("WebContent/fcsall")
        moDvsAllRoot = tpRoot.SelectSingleNode("WebContent/dvsall")
    End Sub

    ''' <summary>
    ''' Expects hCells to map cell keys, as built by PubWeb.joinId, to formula depths, the way
    ''' getNeedCalCellsByParam fills them. Cells are evaluated from the lowest depth upward, so each
    ''' formula reads values already refreshed by the formulas it depends on. When arrResult is
    ''' supplied, results go into it under a zero-based sheet index.
    ''' </summary>
    Public Sub doCalculate(hCells As Hashtable, ByRef arrResult As Hashtable)
        If hCells.Count = 0 Then Return
        Dim arrKeys(hCells.Count - 1) As Integer
        Dim arrKeysStr(hCells.Count - 1) As String
        Dim ec As System.Collections.IEnumerator = hCells.GetEnumerator()
        Dim i As Integer = 0
        Dim ele
        ' Copies the table into parallel arrays: the depths go into arrKeys and the cell keys into
        ' arrKeysStr.
        While ec.MoveNext
            ele = ec.Current
            arrKeys(i) = ele.value
            arrKeysStr(i) = ele.key
            i += 1
        End While
        ' Sorts the keys by depth and moves each key along with its depth. For example, depths
        ' B:3, A:1, C:2 give the order A, C, B. Keys with equal depths have no guaranteed order
        ' among themselves.
        Array.Sort(arrKeys, arrKeysStr)


        Dim idc As System.Collections.IEnumerator = arrKeysStr.GetEnumerator()
        Dim cid As String
        Dim retv As String = ""
        Dim rettxt As String = ""
        Dim idxSheet As Integer
        Dim r As Integer
        Dim c As Integer
        While idc.MoveNext
            cid = idc.Current
            ' Splits the key back into a one-based sheet index, a row and a column.
            PubWeb.parseId(cid, idxSheet, r, c)
            ' Calculate also stores the new v and txt in the grid cell, and that stored value is
            ' what later, deeper formulas read.
            Calculate(idxSheet, r, c, retv, rettxt)
            If Not arrResult Is Nothing Then
                ' The result table uses zero-based sheet indexes, hence the minus one.
                PubWeb.PushV(arrResult, idxSheet - 1, r, c, retv, rettxt)
            End If
        End While

    End Sub

    ''' <summary>
    ''' For a changed cell (one-based sheet sh, row r, column c), collects the fcs rule groups to
    ''' re-evaluate, keyed by the cell they apply to. Two kinds count: type 1 rules whose own range
    ''' covers the cell, and rules whose formulas reference the cell. An existing key is never
    ''' replaced, so the first fcs found for a cell wins.
    ''' </summary>
    Public Sub getFmtConditionByParam(fcsAllNode As Xml.XmlElement, sh As Integer, r As Integer, c As Integer, ByRef hResult As Hashtable)
        Dim iMainSh As Integer
        ' Matches fcs elements that contain a type 1 fc whose sibling rng covers the cell. The rng
        ' needs r2 and c2 for these range tests to succeed.
        Dim rngNodes As Xml.XmlNodeList = fcsAllNode.SelectNodes("fcs[fc[@type=1 and ../rng/@sh=" & sh & " and ../rng/@r1<=" & r & " and ../rng/@r2>=" & r & " and ../rng/@c1<=" & c & " and ../rng/@c2>=" & c & "]]")
        Dim rngNode As Xml.XmlElement
        Dim sql As String
        Dim tmpFcsNode As Xml.XmlElement
        Dim tmpRng As Xml.XmlElement
        Dim i As Integer, j As Integer, m1 As Integer, m2 As Integer
        Dim rKey As String


        For Each rngNode In rngNodes
            ' Every match here uses the changed cell itself as the key, so only the first matching
            ' fcs is recorded for it.
            rKey = PubWeb.joinId(sh, r, c)
            If Not hResult.ContainsKey(rKey) Then
                hResult.Add(rKey, rngNode)
            End If
        Next

        '如果引用于公式或合并单元格则遍历所有公式
        sql = "fcs/fc/fm/pc[" & "@sh='" & sh & "' and (" & "(@r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & ")"
        ' Together with the line before, builds a query for pc references on sheet sh that cover
        ' the cell in one of three ways: through their plain rectangle, through rows extended to
        ' r2_n, or through columns extended to c2_n. The sheet is compared as text and the bounds
        ' as numbers.
        sql = sql & " or (@r1<=" & r.ToString() & " and @r2_n>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & ")"
        sql = sql & " or (@r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2_n>=" & c.ToString() & ")"
        sql = sql & ")]"
        rngNodes = fcsAllNode.SelectNodes(sql)
        For Each rngNode In rngNodes
            ' pc sits under fm, which sits under fc, which sits under fcs, so three parents up is
            ' the rule group.
            tmpFcsNode = rngNode.ParentNode.ParentNode.ParentNode 'ancestor::fcs//
            tmpRng = tmpFcsNode.SelectSingleNode("rng")
            ' A rule group that spans more than one cell only needs the cells whose shifted
            ' reference reaches the changed cell; getResultRng narrows the rng rectangle to those
            ' cells.
            If CLng(tmpRng.GetAttribute("r2")) > CLng(tmpRng.GetAttribute("r1")) Or CLng(tmpRng.GetAttribute("c2")) > CLng(tmpRng.GetAttribute("c1")) Then
                iMainSh = CInt(tmpRng.GetAttribute("sh"))
                ' The output order is first row, first column, last row, last column, and it lands
                ' in m1, i, m2 and j.
                getResultRng(rngNode, tmpRng, r, c, m1, i, m2, j)
                For lR As Integer = m1 To m2
                    For lc As Integer = i To j
                        ' Keys use the rule group's own sheet, which can differ from the sheet of
                        ' the changed cell.
                        rKey = PubWeb.joinId(iMainSh, lR, lc)
                        If Not hResult.ContainsKey(rKey) Then
                            hResult.Add(rKey, tmpFcsNode)
                        End If
                    Next
                Next
            Else
                ' A single-cell rule group has only that one cell as its target.
                rKey = PubWeb.joinId(CInt(tmpRng.GetAttribute("sh")), CLng(tmpRng.GetAttribute("r1")), CLng(tmpRng.GetAttribute("c1")))
                If Not hResult.ContainsKey(rKey) Then
                    hResult.Add(rKey, tmpFcsNode)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' 按参数获取需要重新计算的公式坐标
    ''' </summary>
    ''' <param name="fldIds"></param>
    ''' <param name="hFormulaCells"></param>
    ''' <remarks></remarks>
    Public Sub getNeedCalCellsByFlds(fldIds As String, ByRef hFormulaCells As Hashtable)
        ' Wraps fldIds in commas and tests each f's @i as a whole comma-bounded token. For fldIds
        ' "3,12", the ids 3 and 12 match but 1 and 2 do not. Every cell in each matching rectangle
        ' is then handled as a changed cell.
        Dim tsNodes As Xml.XmlNodeList = moTsRoot.SelectNodes("t/f[contains('," & fldIds & ",',concat(',',@i,','))]")
        Dim tsNode As Xml.XmlElement
        Dim sh As Integer
        Dim r1 As Integer, c1 As Integer
        Dim r2 As Integer, c2 As Integer
        Dim r As Integer, c As Integer

        For Each tsNode In tsNodes
            sh = CInt(tsNode.GetAttribute("sh"))
            r1 = CInt(tsNode.GetAttribute("r1"))
            c1 = CInt(tsNode.GetAttribute("c1"))
            r2 = CInt(tsNode.GetAttribute("r2"))
            c2 = CInt(tsNode.GetAttribute("c2"))
            For r = r1 To r2
                For c = c1 To c2
                    getNeedCalCellsByParam(sh, r, c, hFormulaCells)
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' 增加删除行列中的calCell
    ''' </summary>
    ''' <param name="arrParam">
    ''' arrParam.item("t")--工作表
    ''' arrParam.item("c")--列
    ''' arrParam.item("r")--行
    ''' arrParam.item("operate")=4(增加行，0(增加列),-4(删除行),-1(删除列),行列合并9,单元格拆分19
    ''' </param>
    ''' <param name="hFormulaCells"></param>
    ''' <remarks></remarks>
    Public Sub getNeedCalCellsByArrParam(ByRef arrParam As ArrayList, ByRef hFormulaCells As Hashtable)
        Dim hParam As Hashtable
        For Each hParam In arrParam
            ' The t entry holds a zero-based sheet index; adding one gives the one-based sheet
            ' number that the formula XML uses.
            getNeedCalCellsByParam(hParam.item("t") + 1, hParam.item("r"), hParam.item("c"), hFormulaCells)
        Next
    End Sub
    ''' <summary>
    ''' 获取所有依赖本单元格的单元格
    ''' </summary>
    ''' <param name="sh"></param>
    ''' <param name="r"></param>
    ''' <param name="c"></param>
    ''' <param name="hFormulaCells">需计算单元格集合 arrAllCalCells.item("sheet/r/c")=单元格公式深度</param>
    ''' <remarks></remarks>
    Public Sub getNeedCalCellsByParam(sh As Integer, r As Integer, c As Integer, ByRef hFormulaCells As Hashtable)
        ' With no formulas in the template, nothing can depend on the cell. Otherwise this adds to
        ' hFormulaCells every formula cell that reads (sh, r, c), directly or through a chain of
        ' formulas, along with its depth from getFormulaDeep. A key that is already present is
        ' neither added again nor followed, which ends the walk on circular references and keeps
        ' the first depth recorded.
        If moFsRoot.ChildNodes.Count = 0 Then Return
        Dim sql As String = ""
        Dim rcsNodes As Xml.XmlNodeList
        Dim i As Integer, j As Integer, m1 As Integer, m2 As Integer
        Dim rcNode As Xml.XmlElement
        Dim pcNode As Xml.XmlElement
        Dim iPcSh As Integer
        Dim sKey As String

        sql = ""
        ' Uses the same three-way coverage test as getFmtConditionByParam, but applies it to the
        ' pc references of formula host ranges in the fs section.
        sql = "fm/rcs/rc/pc[" & "@sh='" & sh & "' and (" & "(@r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & ")"
        sql = sql & " or (@r1<=" & r.ToString() & " and @r2_n>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & ")"
        sql = sql & " or (@r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2_n>=" & c.ToString() & ")"
        sql = sql & ")]"
        rcsNodes = moFsRoot.SelectNodes(sql)

        For Each pcNode In rcsNodes
            ' rc is the host range of the formula that holds this reference. Its sh is the sheet
            ' where the dependent cells live, and it may differ from sh.
            rcNode = pcNode.ParentNode 'ancestor::rc
            iPcSh = CInt(rcNode.GetAttribute("sh"))
            ' When the host range has several cells, keeps only the cells whose own shifted
            ' reference covers (r, c).
            If CLng(rcNode.GetAttribute("r2")) > CLng(rcNode.GetAttribute("r1")) Or CLng(rcNode.GetAttribute("c2")) > CLng(rcNode.GetAttribute("c1")) Then
                getResultRng(pcNode, rcNode, r, c, m1, i, m2, j)
                For lR As Integer = m1 To m2
                    For lc As Integer = i To j
                        sKey = PubWeb.joinId(iPcSh, lR, lc)
                        If Not hFormulaCells.ContainsKey(sKey) Then
                            ' The depth is recorded before recursing, so a cycle that leads back
                            ' to this cell finds the key and stops. Each new cell is fully
                            ' explored before the next reference is examined.
                            hFormulaCells.Add(sKey, getFormulaDeep(lR, lc, rcNode))
                            getNeedCalCellsByParam(iPcSh, lR, lc, hFormulaCells)
                        End If
                    Next
                Next
            Else
                ' For a single-cell host, these variables are reused as the row and column of that
                ' one cell.
                m1 = CInt(rcNode.GetAttribute("r1"))
                i = CInt(rcNode.GetAttribute("c1"))
                sKey = PubWeb.joinId(iPcSh, m1, i)
                If Not hFormulaCells.ContainsKey(sKey) Then
                    hFormulaCells.Add(sKey, getFormulaDeep(m1, i, rcNode))
                    getNeedCalCellsByParam(iPcSh, m1, i, hFormulaCells)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 获取实际所在的行列范围
    ''' </summary>
    ''' <param name="pcNode"></param>
    ''' <param name="rcNode"></param>
    ''' <param name="r"></param>
    ''' <param name="c"></param>
    ''' <param name="r1"></param>
    ''' <param name="c1"></param>
    ''' <param name="r2"></param>
    ''' <param name="c2"></param>
    ''' <remarks></remarks>
    Public Sub getResultRng(pcNode As Xml.XmlElement, rcNode As Xml.XmlElement, r As Integer, c As Integer, ByRef r1 As Integer, ByRef c1 As Integer, ByRef r2 As Integer, ByRef c2 As Integer)
        ' Given a reference pc of host range rc and a referenced cell (r, c), returns in r1..r2
        ' and c1..c2 the part of rc whose formulas reach that cell. It starts from the whole of
        ' rc. Rows are narrowed only when rc spans rows and pc moves at both ends (r1 below r1_n
        ' and r2 below r2_n); columns follow the same rule with the c attributes.
        Dim lr1 As Integer
        Dim lr2 As Integer
        Dim i As Integer

        r1 = CInt(rcNode.GetAttribute("r1")) : r2 = CInt(rcNode.GetAttribute("r2"))
        c1 = CInt(rcNode.GetAttribute("c1")) : c2 = CInt(rcNode.GetAttribute("c2"))
        If CLng(rcNode.GetAttribute("r2")) > CLng(rcNode.GetAttribute("r1")) Then '包含行范围
            If Not pcNode.Attributes.GetNamedItem("r1_n") Is Nothing Then '存在合并
                If CLng(pcNode.GetAttribute("r1")) < CLng(pcNode.GetAttribute("r1_n")) And CLng(pcNode.GetAttribute("r2")) < CLng(pcNode.GetAttribute("r2_n")) Then '合并包含范围
                    lr1 = -1
                    lr2 = -1
                    ' Tries each offset i from 0 to r1_n - r1, where offset i reads rows r1+i to
                    ' r2+i, and records the first and last offsets of the first unbroken run that
                    ' contains r. Example: pc rows 2-3, r1_n 6, host rows 5-9, r = 4. Offset 0
                    ' (rows 2-3) misses, offsets 1 (rows 3-4) and 2 (rows 4-5) hit, and offset 3
                    ' (rows 5-6) misses. So lr1 = 1, lr2 = 2, and the result is host rows 6 to 7.
                    For i = 0 To CDbl(pcNode.GetAttribute("r1_n")) - CDbl(pcNode.GetAttribute("r1"))
                        If CDbl(pcNode.GetAttribute("r1")) + i <= r And r <= CDbl(pcNode.GetAttribute("r2")) + i Then
                            If lr1 = -1 Then lr1 = i
                        Else
                            If lr1 <> -1 Then
                                lr2 = i - 1
                                Exit For
                            End If
                        End If
                    Next
                    ' If the run reaches the final offset, i is one past the upper bound after the
                    ' completed For loop, so i - 1 is that bound.
                    If lr1 <> -1 And lr2 = -1 Then lr2 = i - 1
                    ' If no offset reaches r, the result falls back to the first host row only.
                    If lr1 = -1 Then lr1 = 0
                    If lr2 = -1 Then lr2 = 0
                    ' Offsets are counted from the host range's first row, not from the referenced
                    ' rows.
                    r1 = CDbl(rcNode.GetAttribute("r1")) + lr1
                    r2 = CDbl(rcNode.GetAttribute("r1")) + lr2
                End If
            End If
        End If

        If CLng(rcNode.GetAttribute("c2")) > CLng(rcNode.GetAttribute("c1")) Then '包含列范围
            If Not pcNode.Attributes.GetNamedItem("c1_n") Is Nothing Then '存在合并
                If CLng(pcNode.GetAttribute("c1")) < CLng(pcNode.GetAttribute("c1_n")) And CLng(pcNode.GetAttribute("c2")) < CLng(pcNode.GetAttribute("c2_n")) Then '合并包含范围
                    lr1 = -1
                    lr2 = -1
                    ' Column version of the row search above, using c1, c2, c1_n and c2_n and
                    ' comparing against c.
                    For i = 0 To CDbl(pcNode.GetAttribute("c1_n")) - CDbl(pcNode.GetAttribute("c1"))
                        If CDbl(pcNode.GetAttribute("c1")) + i <= c And c <= CDbl(pcNode.GetAttribute("c2")) + i Then
                            If lr1 = -1 Then lr1 = i
                        Else
                            If lr1 <> -1 Then
                                lr2 = i - 1
                                Exit For
                            End If
                        End If
                    Next
                    If lr1 <> -1 And lr2 = -1 Then lr2 = i - 1
                    If lr1 = -1 Then lr1 = 0
                    If lr2 = -1 Then lr2 = 0
                    c1 = CDbl(rcNode.GetAttribute("c1")) + lr1
                    c2 = CDbl(rcNode.GetAttribute("c1")) + lr2
                End If
            End If
        End If

        ' Keeps each range at least one row and one column wide.
        If r2 < r1 Then r2 = r1
        If c2 < c1 Then c2 = c1
    End Sub


    ''' <summary>
    ''' Works the other way round from getResultRng: for host cell (r, c) inside rc, returns the
    ''' rectangle that reference pc actually reads. An end whose _n value is larger moves by the
    ''' host cell's offset from rc's first row or column, and an end without that marker stays
    ''' fixed, which lets a range grow. Example with host first row 5 and r = 7: pc rows 2-3 with
    ''' r1_n 6 and r2_n 7 reads rows 4-5, while pc rows 1-1 with r1_n 1 and r2_n 5 reads rows 1-3.
    ''' The two flags report whether a row end or a column end moved.
    ''' </summary>
    Public Sub getParamsRng(rcNode As Xml.XmlElement, pcNode As Xml.XmlElement, r As Integer, c As Integer, ByRef r1 As Integer, ByRef c1 As Integer, ByRef r2 As Integer, ByRef c2 As Integer, Optional ByRef formulaIsMergedR As Boolean = False, Optional ByRef formulaIsMergedC As Boolean = False)
        Dim isMergeDiffCell As Boolean = False


        r1 = CInt(pcNode.GetAttribute("r1")) : c1 = CInt(pcNode.GetAttribute("c1"))
        r2 = CInt(pcNode.GetAttribute("r2")) : c2 = CInt(pcNode.GetAttribute("c2"))
        If CLng(rcNode.GetAttribute("r2")) > CLng(rcNode.GetAttribute("r1")) Then
            If Not pcNode.Attributes.GetNamedItem("r1_n") Is Nothing Then
                If CLng(pcNode.GetAttribute("r1")) < CLng(pcNode.GetAttribute("r1_n")) Then
                    r1 = CDbl(pcNode.GetAttribute("r1")) + r - CDbl(rcNode.GetAttribute("r1"))
                    formulaIsMergedR = True
                End If
                If CLng(pcNode.GetAttribute("r2")) < CLng(pcNode.GetAttribute("r2_n")) Then
                    r2 = CDbl(pcNode.GetAttribute("r2")) + r - CDbl(rcNode.GetAttribute("r1"))
                    formulaIsMergedR = True
                End If
            End If
        End If
        If CLng(rcNode.GetAttribute("c2")) > CLng(rcNode.GetAttribute("c1")) Then
            If Not pcNode.Attributes.GetNamedItem("c1_n") Is Nothing Then
                If CLng(pcNode.GetAttribute("c1")) < CLng(pcNode.GetAttribute("c1_n")) Then
                    c1 = CDbl(pcNode.GetAttribute("c1")) + c - CDbl(rcNode.GetAttribute("c1"))
                    formulaIsMergedC = True
                End If
                If CLng(pcNode.GetAttribute("c2")) < CLng(pcNode.GetAttribute("c2_n")) Then
                    c2 = CDbl(pcNode.GetAttribute("c2")) + c - CDbl(rcNode.GetAttribute("c1"))
                    formulaIsMergedC = True
                End If
            End If
        End If
        ' If only the first end moved and passed the second, the range shrinks to one row or
        ' column.
        If r2 < r1 Then r2 = r1
        If c2 < c1 Then c2 = c1

    End Sub
    ''' <summary>
    ''' Gives the depth of one cell of host range rc: the deep attribute, plus step times the cell's
    ''' offset from the first row, plus step times its column offset when rc spans columns. Example:
    ''' deep 2, step 1, rows 5-9, r = 8 gives 2 + 3 × 1 = 5, so with a positive step lower rows sort
    ''' after upper ones in doCalculate. Without a step attribute, every cell shares the base depth.
    ''' </summary>
    Public Shared Function getFormulaDeep(r As Integer, c As Integer, rcNode As Xml.XmlElement) As Integer
        Dim deep As Integer
        Dim step1 As Integer
        deep = CInt(rcNode.GetAttribute("deep"))
        step1 = 0
        If CLng(rcNode.GetAttribute("r2")) > CLng(rcNode.GetAttribute("r1")) Then
            If Not rcNode.Attributes.GetNamedItem("step") Is Nothing Then
                step1 = CInt(rcNode.GetAttribute("step"))
            Else
                step1 = 0
            End If
            deep = CDbl(deep) + (CDbl(r) - CDbl(rcNode.GetAttribute("r1"))) * CDbl(step1)
        End If
        If CLng(rcNode.GetAttribute("c2")) > CLng(rcNode.GetAttribute("c1")) Then
            If Not rcNode.Attributes.GetNamedItem("step") Is Nothing Then
                step1 = CInt(rcNode.GetAttribute("step"))
            Else
                step1 = 0
            End If
            deep = CDbl(deep) + (CDbl(c) - CDbl(rcNode.GetAttribute("c1"))) * CDbl(step1)
        End If
        getFormulaDeep = deep
    End Function

    ''' <summary>
    ''' Evaluates the formula whose host range covers the cell, where Sheet is the one-based sheet
    ''' number as text. Returns the cleaned result in v and the formatted text in txt, and also
    ''' writes both into the grid cell. When no formula covers the cell, both outputs are empty and
    ''' the grid is not touched.
    ''' </summary>
    Private Sub Calculate(Sheet As String, r As Integer, c As Integer, ByRef v As String, ByRef txt As String, Optional rm As System.Resources.ResourceManager = Nothing)
        Dim col, row As Integer
        Dim arrcol, arrrow As ArrayList
        Dim hCellAtt As Hashtable
        Dim ParamV As Integer
        Dim iBaseType As Integer = 0
        Dim str1 As String
        Dim tsall As Xml.XmlElement = moTsRoot
        Dim tsNode As Xml.XmlElement
        Dim rcNode As Xml.XmlElement
        Dim pcNode As Xml.XmlElement
        Dim pasNode As Xml.XmlElement
        Dim paNode As Xml.XmlElement
        Dim iPcSh As Integer
        Dim sParam As String
        Dim sResult As String
        Dim cellValue As String
        Dim bIsRngMergeDiff As Boolean
        Dim bIsRngMergeDiff1 As Boolean
        Dim iR1MergeDiff As Integer
        Dim iC1MergeDiff As Integer
        Dim iR2MergeDiff As Integer
        Dim iC2MergeDiff As Integer


        ' The bt of the first covering t/f entry is passed to the calculator; it stays 0 when no
        ' type entry covers the cell.
        tsNode = tsall.SelectSingleNode("t/f[@sh='" & Sheet & "' and @r1<=" & r & " and @r2>=" & r & " and @c1<=" & c & " and @c2>=" & c & "]")
        If Not tsNode Is Nothing Then
            iBaseType = CInt(tsNode.GetAttribute("bt"))
        End If


        ' Takes the first rc that covers the cell; the formula text and parameter list belong to
        ' the fm two levels above it.
        rcNode = moFsRoot.SelectSingleNode("fm/rcs/rc[@sh='" & Sheet.ToString() & "' and @r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & "]")
        If rcNode Is Nothing Then
            v = ""
            txt = ""
        Else
            pcNode = rcNode.ParentNode.ParentNode
            ' txt1 holds the formula text with parameter tokens, which the loop below replaces
            ' with literal values.
            str1 = pcNode.SelectSingleNode("txt1").InnerText


            pasNode = pcNode.SelectSingleNode("pas")
            ' Each pa gives a token (its text), the sheet it reads (sh), and the index i of the
            ' matching pc under the host rc.
            For Each paNode In pasNode.ChildNodes
                sParam = paNode.InnerText
                iPcSh = paNode.GetAttribute("sh")
                pcNode = rcNode.SelectSingleNode("pc[@i=" + paNode.GetAttribute("i") + "]")
                bIsRngMergeDiff1 = False
                bIsRngMergeDiff = False


                getParamsRng(rcNode, pcNode, r, c, iR1MergeDiff, iC1MergeDiff, iR2MergeDiff, iC2MergeDiff, bIsRngMergeDiff1, bIsRngMergeDiff)
                ' A sheet of 0 leaves the token unchanged in the formula text.
                If iPcSh = 0 Then
                Else
                    arrcol = moArrV(iPcSh - 1)
                    ' Shifted rows that run past the sheet's last row fall back to the reference's
                    ' stored rows. Columns are checked the same way against the length of the row
                    ' found at iR1MergeDiff.
                    If bIsRngMergeDiff1 Then
                        If iR1MergeDiff > arrcol.Count - 1 Or iR2MergeDiff > arrcol.Count - 1 Then
                            iR1MergeDiff = CInt(pcNode.GetAttribute("r1"))
                            iR2MergeDiff = CInt(pcNode.GetAttribute("r2"))
                        End If
                    End If
                    If bIsRngMergeDiff Then
                        If iC1MergeDiff > CType(arrcol.Item(iR1MergeDiff), ArrayList).Count - 1 Or iC2MergeDiff > CType(arrcol.Item(iR1MergeDiff), ArrayList).Count - 1 Then
                            iC1MergeDiff = CInt(pcNode.GetAttribute("c1"))
                            iC2MergeDiff = CInt(pcNode.GetAttribute("c2"))
                        End If
                    End If
                    cellValue = ""
                    ' Rows are the outer loop and columns the inner one, so a two-by-two range is
                    ' listed row by row.
                    For row = iR1MergeDiff To iR2MergeDiff
                        arrrow = arrcol.Item(row)
                        For col = iC1MergeDiff To iC2MergeDiff
                            hCellAtt = arrrow.Item(col)
                            sResult = hCellAtt("v")
                            ' The referenced cell's bt picks the literal form: 1 is numeric, 0 is
                            ' a number or quoted text, and any other code is a date or quoted
                            ' text.
                            ParamV = isString(iPcSh, row, col, moTsRoot)
                            If ParamV = 1 Then
                                ' Numbers are normalised through CDbl and negatives are put in
                                ' parentheses, so "-3" becomes "(-3)". For numeric cells, any
                                ' other non-empty text counts as 0.
                                If IsNumeric(sResult) Then
                                    sResult = CDbl(sResult).ToString()
                                    If CDbl(sResult) < 0 Then sResult = "(" & sResult & ")"
                                Else
                                    If sResult <> "" Then
                                        sResult = 0
                                    End If
                                End If
                                ' If the formula compares this token with 0, a blank becomes 0. If
                                ' it compares the token with an empty string, a 0 becomes an empty
                                ' literal. When both appear, a blank ends up as the empty literal.
                                If InStr(str1, sParam & "=0") > 0 Then
                                    If sResult = "" Then
                                        sResult = 0
                                    End If
                                End If
                                If InStr(str1, sParam & "=""""") > 0 Then
                                    If sResult = "0" Then
                                        sResult = """"""
                                    End If
                                End If
                            Else
                                If ParamV = 0 Then
                                    If IsNumeric(sResult) Then
                                        sResult = CDbl(sResult).ToString()
                                        If CDbl(sResult) < 0 Then sResult = "(" & sResult & ")"
                                    Else
                                        If sResult <> "" Then
                                            sResult = """" & sResult & """"
                                        End If
                                    End If

                                Else
                                    ' Dates become #...# literals; other text goes through
                                    ' PubWeb.instead before it is quoted.
                                    If IsDate(sResult) = True Then
                                        sResult = "#" & sResult & "#"
                                    Else
                                        If sResult <> "" Then
                                            sResult = """" & PubWeb.instead(sResult, 2) & """"
                                        End If
                                    End If
                                End If
                            End If

                            ' Cells of type 3 whose mc Or mr value is positive are left out of the
                            ' list.
                            If Not (ParamV = 3 And (hCellAtt("mc") Or hCellAtt("mr")) > 0) Then
                                ' Values are joined with commas. Under type 1, a three-cell range
                                ' holding 1, blank and -2 becomes "1,,(-2)" once the leading comma
                                ' is dropped.
                                cellValue = cellValue & "," & sResult
                            End If

                        Next
                    Next

                    If cellValue <> "" Then
                        cellValue = cellValue.Substring(1)
                    End If
                    ' Replace changes every occurrence of the token in the formula text.
                    str1 = Replace(str1, sParam, cellValue)
                End If
            Next

            Dim cal As ESCal10.Calculator = New ESCal10.CalculatorClass
            Dim reStr1 As String
            ' ROW() and COLUMN() become the host cell's row and column as quoted strings. Only the
            ' all-upper and all-lower spellings are handled.
            str1 = Replace(str1, "ROW()", """" & r & """")
            str1 = Replace(str1, "COLUMN()", """" & c & """")
            str1 = Replace(str1, "row()", """" & r & """")
            str1 = Replace(str1, "column()", """" & c & """")
            ' The formula text and the host cell's bt go to ESCal10, and clearDblMarks unquotes
            ' the raw result.
            reStr1 = cal.Calculate(str1, iBaseType, False)
            cal = Nothing
            v = clearDblMarks(reStr1, "cal")
            ' Stores the result in the host cell and formats it by the cell's fid through
            ' moFormat. The stored v is what later formulas in doCalculate read.
            hCellAtt = moArrV(CDbl(Sheet) - 1)(r)(c)
            moFormat.getValByStyle(PubWeb.getProp(hCellAtt, "fid", ""), v, txt)
            Sheet = CDbl(Sheet) - 1
            hCellAtt("v") = v
            hCellAtt("txt") = txt
        End If
    End Sub

    ''' <summary>
    ''' Returns the bt code of the first t/f entry that covers the cell on sheet index (one-based).
    ''' Returns 0 when no entry covers it or no type section is given. Callers treat 1 as numeric, 0
    ''' as general, and any other value as date-or-text.
    ''' </summary>
    Public Function isString(index As Integer, r As Integer, c As Integer, tsNode As Xml.XmlElement) As Integer
        If tsNode Is Nothing Then Return 0
        Dim BaseTypeNode As Xml.XmlElement
        Dim iBaseType As Integer
        BaseTypeNode = tsNode.SelectSingleNode("t/f[@sh=" & index & " and @r1<=" & r & " and @r2>=" & r & " and @c1<=" & c & " and @c2>=" & c & "]")
        If Not BaseTypeNode Is Nothing Then
            iBaseType = CInt(BaseTypeNode.GetAttribute("bt"))
        Else
            iBaseType = 0
        End If
        Return iBaseType
    End Function

    ''' <summary>
    ''' Normalises a calculator result. It trims the text, strips one pair of enclosing double
    ''' quotes, and puts a 0 in front of numbers written like ".5". For non-numeric text with useBy
    ''' "cal", it also collapses doubled quotes, so the text "a""b" wrapped in quotes comes back as
    ''' a"b. Blank input returns an empty string.
    ''' </summary>
    Public Shared Function clearDblMarks(result As String, Optional useBy As String = "") As String

        result = Trim(result)
        If Len(result) = 0 Then Return ""
        If Left(result, 1) = """" And Right(result, 1) = """" Then
            result = Mid(result, 2, Len(result) - 2)
        End If
        If IsNumeric(result) Then
            If Left(result, 1) = "." Then
                result = "0" & result
            End If
        Else
            If useBy = "cal" Then
                result = result.Replace("""""", """")
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' 为指定单元格联动格式化
    ''' </summary>
    ''' <param name="hCellAppFmtCondition"></param>
    ''' <remarks></remarks>
    Public Sub appFmtCondition(hCellAppFmtCondition As Hashtable, Optional ByRef arrResult As Hashtable = Nothing)
        ' For each key in the table built by getFmtConditionByParam, re-evaluates the fcs group
        ' stored as its value, on that single row and column only. The sheet parsed from the key
        ' is not passed on, because calFormatConditions takes the sheet from the group's own rng.
        ' A parsed row of 0 would make it process the whole rule range instead.
        Dim col, row, sh As Integer
        Dim ele As Object
        Dim en As IEnumerator = hCellAppFmtCondition.GetEnumerator()
        Dim sLoc As String
        Dim oFcsNode As Xml.XmlElement
        Dim processR As Integer
        While en.MoveNext()
            ele = en.Current
            sLoc = ele.key
            PubWeb.parseId(sLoc, sh, processR, col)
            oFcsNode = ele.value
            calFormatConditions(oFcsNode, arrResult, processR, col)
        End While


    End Sub

    ''' <summary>
    ''' 计算制定坐标为的单元格的数据及样式
    ''' </summary>
    ''' <param name="oFcsNode"></param>
    ''' <remarks></remarks>
    Friend Sub calFormatConditions(oFcsNode As Xml.XmlElement, Optional ByRef arrResult As Hashtable = Nothing, Optional thisR As Integer = 0, Optional thisC As Integer = 0)
        ' Evaluates the fc rules of one fcs group for each cell of its range, or only for thisR
        ' and thisC when thisR is positive, and assigns the cell's css class. The class is the xl
        ' of the first fc whose condition holds, or else the xl of the group's rng. When arrResult
        ' is supplied, changed classes go into it, along with re-rendered text when a condition
        ' holds.
        Dim arrcol As ArrayList
        Dim arrrow As ArrayList
        Dim col As Integer
        Dim row As Integer

        Dim hCell As Hashtable
        Dim fcNode As Xml.XmlElement
        Dim iOp As Integer
        Dim fcBt As Integer = 0
        Dim tsNode As Xml.XmlElement

        Dim m1 As Integer
        Dim m2 As Integer
        Dim n1 As Integer
        Dim n2 As Integer

        Dim oRgNode As Xml.XmlElement
        Dim iSh As Integer
        Dim sLoc As String

        Dim ifValue1 As Object = ""
        Dim condition As Object = Nothing
        Dim fValue As Object
        Dim fValue1 As Object

        Dim rss As String = String.Empty
        Dim sProcessRowLoc As String


        oRgNode = oFcsNode.SelectSingleNode("rng")
        With oRgNode
            ' The rng sh is one-based; iSh is the zero-based index into moArrV and arrResult.
            iSh = CDbl(.GetAttribute("sh")) - 1
            sLoc = .GetAttribute("xl")
            If thisR > 0 Then
                m1 = thisR : m2 = thisR : n1 = thisC : n2 = thisC
            Else
                m1 = CInt(.GetAttribute("r1")) : n1 = CInt(.GetAttribute("c1"))
                m2 = m1 : n2 = n1
                ' A missing r2 or c2 is written back into the XML, equal to r1 or c1, so later
                ' range queries such as the one in getFmtConditionByParam can match single-cell
                ' ranges.
                If Not .Attributes.GetNamedItem("r2") Is Nothing Then m2 = CInt(.GetAttribute("r2")) Else .SetAttribute("r2", m2)
                If Not .Attributes.GetNamedItem("c2") Is Nothing Then n2 = CInt(.GetAttribute("c2")) Else .SetAttribute("c2", n2)
            End If

        End With
        arrcol = moArrV(iSh)
        For row = m1 To m2
            arrrow = arrcol.Item(row)
            For col = n1 To n2
                hCell = arrrow.Item(col)
                ' Cells with s at or below -3 are skipped and keep their style.
                If CInt(hCell("s")) <= -3 Then
                    Continue For
                End If
                sProcessRowLoc = sLoc

                fcBt = 0
                ' The cell's bt decides how the cell value and the thresholds are compared: 3
                ' compares them as dates, 1 as numbers with non-numeric text counted as 0, and
                ' other codes as they are.
                tsNode = moTsRoot.SelectSingleNode("t/f[@sh='" & iSh + 1 & "' and @r1<=" & row & " and @r2>=" & row & " and @c1<=" & col & " and @c2>=" & col & "]")
                If Not tsNode Is Nothing Then
                    fcBt = CInt(tsNode.GetAttribute("bt"))
                End If
                ' fc children are tried in document order; the first one whose condition holds
                ' sets the class and ends the search.
                For Each fcNode In oFcsNode.SelectNodes("fc")
                    If fcNode.GetAttribute("type") = 1 Then
                        fValue = hCell("v")
                        If fcBt = 3 And IsDate(fValue) Then
                            fValue = CDate(fValue)
                        End If
                        If fcBt = 1 Then
                            If IsNumeric(fValue) Then
                                fValue = CDbl(fValue)
                            Else
                                fValue = 0
                            End If
                        End If
                        iOp = CInt(fcNode.GetAttribute("op"))
                        ' The threshold comes from fm i=1 evaluated for this cell, so relative
                        ' references shift with the row and column.
                        fValue1 = calFormatConditions_calformula(fcNode.SelectSingleNode("fm[@i=1]"), fcBt, row, col)
                        If fcBt = 3 And IsDate(fValue1) Then
                            fValue1 = CDate(fValue1)
                        End If
                        If fcBt = 1 Then
                            If IsNumeric(fValue1) Then
                                fValue1 = CDbl(fValue1)
                            Else
                                fValue1 = 0
                            End If
                        End If
                        ' Operators 1 and 2 also need a second bound, taken from fm i=2.
                        If (iOp = 1 Or iOp = 2) Then
                            ifValue1 = calFormatConditions_calformula(fcNode.SelectSingleNode("fm[@i=2]"), fcBt, row, col)
                            If fcBt = 3 And IsDate(ifValue1) Then
                                ifValue1 = CDate(ifValue1)
                            End If
                            If fcBt = 1 Then
                                If IsNumeric(ifValue1) Then
                                    ifValue1 = CDbl(ifValue1)
                                Else
                                    ifValue1 = 0
                                End If
                            End If
                        End If

                        ' When one side is "0" and the other is empty, the cell value is replaced
                        ' by the threshold, so an empty cell tested against 0 counts as equal.
                        If CStr(fValue) & CStr(fValue1) = "0" Then
                            fValue = fValue1
                        End If

                        '值是否满足条件 
                        Select Case iOp
                            Case 1 '大于等于 and 小于等于   '"值1" & 运算符 & "值2"
                                ' A blank upper bound paired with a lower bound of 0, or the
                                ' reverse, takes the lower bound, which turns the range into a
                                ' single value.
                                If CStr(ifValue1) & CStr(fValue1) = "0" Then ifValue1 = fValue1
                                condition = fValue >= fValue1 And fValue <= ifValue1
                            Case 3 '等于
                                condition = fValue = fValue1
                            Case 5 '大于
                                condition = fValue > fValue1
                            Case 7 '大于等于
                                condition = fValue >= fValue1
                            Case 6 '小于
                                condition = fValue < fValue1
                            Case 8 '小于等于
                                condition = fValue <= fValue1
                            Case 2 '小于 or 大于
                                If CStr(ifValue1) & CStr(fValue1) = "0" Then ifValue1 = fValue1
                                condition = fValue < fValue1 Or fValue > ifValue1
                            Case 4 '不等于
                                condition = fValue <> fValue1
                        End Select
                        If condition Then
                            sProcessRowLoc = fcNode.GetAttribute("xl")
                            Exit For
                        End If
                    ElseIf fcNode.GetAttribute("type") = 2 Then
                        ' Type 2 rules evaluate fm i=1 as a whole with type 4. The result comes
                        ' back as text, so "true" in any letter case, or a positive number, makes
                        ' the rule hold.
                        condition = calFormatConditions_calformula(fcNode.SelectSingleNode("fm[@i=1]"), 4, row, col)
                        If TypeName(condition) = "Boolean" Then
                            If CBool(condition) Then
                                sProcessRowLoc = fcNode.GetAttribute("xl")
                                Exit For
                            End If
                        ElseIf TypeName(condition) = "String" Then
                            If condition.tolower = "true" Then
                                sProcessRowLoc = fcNode.GetAttribute("xl")
                                Exit For
                            ElseIf IsNumeric(condition) Then
                                If condition > 0 Then
                                    sProcessRowLoc = fcNode.GetAttribute("xl")
                                    Exit For
                                End If
                            End If
                        End If
                    ElseIf fcNode.GetAttribute("type") = 9 Then
                        fValue = hCell("v")
                        Dim port As String
                        port = fcNode.GetAttribute("t")
                        ' Type 9 tests the cell text against attribute t. top 0 means it contains
                        ' t, 1 means it does not contain t, 2 means its first character equals t,
                        ' and 3 means its last character equals t. A non-numeric top skips the
                        ' rule.
                        If Not IsNumeric(fcNode.GetAttribute("top")) Then Continue For
                        If CDbl(fcNode.GetAttribute("top")) = 0 Then
                            condition = IIf(InStr(CStr(fValue), port) > 0, True, False)
                        ElseIf CDbl(fcNode.GetAttribute("top")) = 1 Then
                            condition = IIf(InStr(CStr(fValue), port) <= 0, True, False)
                        ElseIf CDbl(fcNode.GetAttribute("top")) = 3 Then
                            condition = IIf(Right(fValue, 1) = port, True, False)
                        ElseIf CDbl(fcNode.GetAttribute("top")) = 2 Then
                            condition = IIf(Left(fValue, 1) = port, True, False)
                        Else
                            If String.IsNullOrEmpty(fcNode.GetAttribute("top")) Then
                                condition = False
                            End If
                        End If
                        If TypeName(condition) = "Boolean" Then
                            If CBool(condition) = True Then
                                sProcessRowLoc = fcNode.GetAttribute("xl")
                                Exit For
                            End If
                        End If
                    ElseIf fcNode.GetAttribute("type") = 11 Then
                        condition = calFormatConditions_calformula(fcNode.SelectSingleNode("fm[@i=1]"), 4, row, col)
                        If TypeName(condition) = "Boolean" Then
                            If CBool(condition) = True Then
                                sProcessRowLoc = fcNode.GetAttribute("xl")
                                Exit For
                            End If
                        End If
                    ElseIf fcNode.GetAttribute("type") = 10 Then
                        ' Type 10 holds for an empty cell value; type 13 below holds for a
                        ' non-empty one.
                        fValue = hCell("v")
                        If String.IsNullOrEmpty(fValue) Then
                            condition = True
                            sProcessRowLoc = fcNode.GetAttribute("xl")
                            Exit For
                        End If
                        condition = False
                    ElseIf fcNode.GetAttribute("type") = 13 Then
                        fValue = hCell("v")
                        If Not String.IsNullOrEmpty(fValue) Then
                            condition = True
                            sProcessRowLoc = fcNode.GetAttribute("xl")
                            Exit For
                        End If
                        condition = False
                    ElseIf fcNode.GetAttribute("type") = 8 Then
                    ElseIf fcNode.GetAttribute("type") = 12 Then
                    ElseIf fcNode.GetAttribute("type") = 5 Then 'cell拆分
                    ElseIf fcNode.GetAttribute("type") = 4 Then
                    ElseIf fcNode.GetAttribute("type") = 3 Then 'cell合并
                    ElseIf fcNode.GetAttribute("type") = 6 Then 'Insert Rals cell(1)
                    ElseIf fcNode.GetAttribute("type") = 16 Then 'Insert Rals cell(1)
                    ElseIf fcNode.GetAttribute("type") = 17 Then

                    End If
                Next
                ' The class is pushed and stored only when it differs from the cell's current css,
                ' so cells whose class is unchanged add nothing to arrResult.
                If Not hCell.ContainsKey("css") OrElse hCell("css") <> sProcessRowLoc Then
                    If Not arrResult Is Nothing Then
                        PubWeb.PushCss(arrResult, iSh, row, col, sProcessRowLoc)
                    End If
                    PubWeb.appendProp(hCell, "css", sProcessRowLoc)
                End If
                ' When the last evaluated condition is true, the cell text is re-rendered with
                ' moIfFormat by its fid, v stays the same, and both are pushed into arrResult.
                If TypeName(condition) = "Boolean" Then
                    If CBool(condition) Then
                        moIfFormat.getValByStyle(PubWeb.getProp(hCell, "fid", ""), hCell("v"), rss)
                        hCell("v") = hCell("v")
                        hCell("txt") = rss
                        If Not arrResult Is Nothing Then
                            PubWeb.PushV(arrResult, iSh, row, col, hCell("v"), rss)
                        End If
                    End If
                End If


            Next
        Next
    End Sub


    ''' <summary>
    ''' Evaluates one fm formula of a rule for cell (r, c) and returns the cleaned result as text.
    ''' The parameter substitution works as in Calculate, with three differences: the formula comes
    ''' from the txt1 attribute, the host range comes from the rng of the rule group two levels up,
    ''' and shifted ranges are neither clamped to the sheet size nor stripped of merged cells.
    ''' </summary>
    Private Function calFormatConditions_calformula(oFmNode As Xml.XmlElement, iRcBaseType As Integer, r As Integer, c As Integer) '单元格
        Dim cal As ESCal10.Calculator
        Dim arrcol As ArrayList
        Dim arrrow As ArrayList
        Dim row As Integer
        Dim col As Integer
        Dim hCellAtt As Hashtable
        Dim str1 As String
        Dim str2 As String
        Dim paramStrNodes As Xml.XmlNodeList
        Dim paramStrNode As Xml.XmlElement
        Dim pcNode As Xml.XmlElement
        Dim rcNode As Xml.XmlElement
        Dim iPcSh As Integer
        Dim sParam As String
        Dim ParamV As Integer
        Dim cellValue As String
        Dim sResult As String
        Dim iC1MergeDiff As Integer
        Dim iR1MergeDiff As Integer
        Dim iR2MergeDiff As Integer
        Dim iC2MergeDiff As Integer
        Dim bIsRngMergeDiff1 As Boolean
        Dim bIsRngMergeDiff2 As Boolean

        sParam = ""
        calFormatConditions_calformula = ""
        cal = Nothing
        str1 = oFmNode.GetAttribute("txt1")
        paramStrNodes = oFmNode.SelectNodes("pa")
        ' fm sits under fc or dv, which sit under fcs or dvs; that group's rng is the host range
        ' from which relative references shift.
        rcNode = oFmNode.ParentNode.ParentNode.SelectSingleNode("rng")

        ParamV = 0
        For Each paramStrNode In paramStrNodes

            sParam = paramStrNode.InnerText
            iPcSh = paramStrNode.GetAttribute("sh")
            pcNode = oFmNode.SelectSingleNode("pc[@i=" + paramStrNode.GetAttribute("i") + "]")

            bIsRngMergeDiff1 = False
            bIsRngMergeDiff2 = False

            getParamsRng(rcNode, pcNode, r, c, iR1MergeDiff, iC1MergeDiff, iR2MergeDiff, iC2MergeDiff, bIsRngMergeDiff1, bIsRngMergeDiff2)

            ' A sheet of 0 leaves the token unchanged in the formula text.
            If iPcSh = 0 Then
            Else

                cellValue = ""
                arrcol = moArrV(iPcSh - 1)
                For row = iR1MergeDiff To iR2MergeDiff
                    arrrow = arrcol.Item(row)
                    For col = iC1MergeDiff To iC2MergeDiff
                        hCellAtt = arrrow.Item(col)
                        sResult = hCellAtt("v")
                        ' The referenced cell's bt chooses the literal form exactly as in
                        ' Calculate: numeric, number-or-quoted-text, or date-or-quoted-text.
                        ParamV = isString(iPcSh, row, col, moTsRoot)
                        If ParamV = 1 Then
                            If IsNumeric(sResult) Then
                                sResult = CDbl(sResult).ToString()
                                If CDbl(sResult) < 0 Then sResult = "(" & sResult & ")"
                            Else
                                If sResult <> "" Then
                                    sResult = 0
                                End If
                            End If
                            If InStr(str1, sParam & "=0") > 0 Then
                                If sResult = "" Then
                                    sResult = 0
                                End If
                            End If
                            If InStr(str1, sParam & "=""""") > 0 Then
                                If sResult = "0" Then
                                    sResult = """"""
                                End If
                            End If
                        Else
                            If ParamV = 0 Then
                                If IsNumeric(sResult) Then
                                    sResult = CDbl(sResult).ToString()
                                    If CDbl(sResult) < 0 Then sResult = "(" & sResult & ")"
                                Else
                                    If sResult <> "" Then
                                        sResult = """" & sResult & """"
                                    End If
                                End If
                            Else
                                If IsDate(sResult) = True Then
                                    sResult = "#" & sResult & "#"
                                Else
                                    If sResult <> "" Then
                                        sResult = """" & PubWeb.instead(sResult, 2) & """"
                                    End If
                                End If
                            End If
                        End If

                        ' Every value in the range is joined with commas, including merged cells.
                        cellValue = cellValue & "," & sResult
                    Next
                Next

                If cellValue <> "" Then
                    cellValue = cellValue.Substring(1)
                End If

                str1 = Replace(str1, sParam, cellValue)
            End If
        Next paramStrNode

        cal = New ESCal10.CalculatorClass

        str1 = Replace(str1, "ROW()", """" & r & """")
        str1 = Replace(str1, "COLUMN()", """" & c & """")
        str1 = Replace(str1, "row()", """" & r & """")
        str1 = Replace(str1, "column()", """" & c & """")

        ' A constant formula with no parameters on a date-typed rule is wrapped in # so the
        ' calculator reads it as a date, unless it already contains #.
        If paramStrNodes.Count = 0 Then
            If iRcBaseType = 3 And IsDate(str1) = True And str1.IndexOf("#") < 0 Then

                str1 = "#" & str1 & "#"
            End If
        End If

        ' iRcBaseType is 4 for formula-type rules; for comparisons it is the cell's bt or the
        ' validation's BaseT.
        str2 = cal.Calculate(str1, iRcBaseType, False)
        cal = Nothing
        calFormatConditions_calformula = clearDblMarks(str2, "cal")

    End Function

    ''' <summary>
    ''' 获取只想参数区域的数据
    ''' </summary>
    ''' <param name="dvsAllNode"></param>
    ''' <param name="sh"></param>
    ''' <param name="r"></param>
    ''' <param name="c"></param>
    ''' <remarks></remarks>
    Public Sub getDataValidationByParam(dvsAllNode As Xml.XmlElement, sh As Integer, r As Integer, c As Integer, ByRef hResult As Hashtable)
        ' Does for data validation what getFmtConditionByParam does for formats. It maps the
        ' changed cell to the dvs groups whose rng covers it, for any dv type. For references from
        ' dv formulas, it adds the group's rng cell when that range is a single cell. The first
        ' group found for a key is kept.
        Dim iSh As Integer
        Dim rngNodes As Xml.XmlNodeList
        Dim rngNode As Xml.XmlElement
        Dim sql As String
        Dim tmpDvsNode As Xml.XmlElement
        Dim tmpRng As Xml.XmlElement
        Dim rKey As String

        rngNodes = dvsAllNode.SelectNodes("dvs[dv[../rng/@sh=" & sh & " and ../rng/@r1<=" & r & " and ../rng/@r2>=" & r & " and ../rng/@c1<=" & c & " and ../rng/@c2>=" & c & "]]")


        For Each rngNode In rngNodes
            ' Every direct match uses the changed cell as the key, so only the first matching dvs
            ' is recorded for it.
            rKey = PubWeb.joinId(sh, r, c)
            If Not hResult.ContainsKey(rKey) Then
                hResult.Add(rKey, rngNode)
            End If
        Next

        '如果引用于公式或合并单元格则遍历所有公式
        sql = "dvs/dv/fm/pc[" & "@sh='" & sh & "' and (" & "(@r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & ")"
        ' Together with the line before, builds the same three-way coverage query used elsewhere,
        ' here over pc references inside dv formulas.
        sql = sql & " or (@r1<=" & r.ToString() & " and @r2_n>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2>=" & c.ToString() & ")"
        sql = sql & " or (@r1<=" & r.ToString() & " and @r2>=" & r.ToString() & " and @c1<=" & c.ToString() & " and @c2_n>=" & c.ToString() & ")"
        sql = sql & ")]"
        rngNodes = dvsAllNode.SelectNodes(sql)
        For Each rngNode In rngNodes
            ' pc sits under fm, which sits under dv, which sits under dvs, so three parents up is
            ' the validation group.
            tmpDvsNode = rngNode.ParentNode.ParentNode.ParentNode 'ancestor::dvs//
            tmpRng = tmpDvsNode.SelectSingleNode("rng")
            If CLng(tmpRng.GetAttribute("r2")) > CLng(tmpRng.GetAttribute("r1")) Or CLng(tmpRng.GetAttribute("c2")) > CLng(tmpRng.GetAttribute("c1")) Then
                iSh = CInt(tmpRng.GetAttribute("sh"))
            Else
                ' For a single-cell validation range, that cell becomes the key.
                rKey = PubWeb.joinId(CInt(tmpRng.GetAttribute("sh")), CLng(tmpRng.GetAttribute("r1")), CLng(tmpRng.GetAttribute("c1")))
                If Not hResult.ContainsKey(rKey) Then
                    hResult.Add(rKey, tmpDvsNode)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs calDataValidation on each collected cell key, using the dvs group stored as its value.
    ''' As in appFmtCondition, the group's rng supplies the sheet, and a parsed row of 0 would widen
    ''' the check to the whole range.
    ''' </summary>
    Public Sub appDataValidation(hCellAppDataValidation As Hashtable, Optional ByRef arrResult As Hashtable = Nothing)
        Dim col As Integer
        Dim row As Integer
        Dim sh As Integer
        Dim ele As Object
        Dim en As IEnumerator = hCellAppDataValidation.GetEnumerator()
        Dim sLoc As String
        Dim oDvsNode As Xml.XmlElement
        Dim processR As Integer
        While en.MoveNext()
            ele = en.Current
            sLoc = ele.key
            PubWeb.parseId(sLoc, sh, processR, col)
            oDvsNode = ele.value
            calDataValidation(oDvsNode, arrResult, processR, col)
        End While
    End Sub

    ''' <summary>
    ''' Checks each cell of the validation range, or only thisR and thisC, against the group's dv
    ''' rules. It reports one verdict per cell through PubWeb.PushDv, together with the prompt and
    ''' alert settings of the last dv examined. bIsCAError ends True when the value passes the last
    ''' test made.
    ''' </summary>
    Public Sub calDataValidation(oDvsNode As Xml.XmlElement, Optional ByRef arrResult As Hashtable = Nothing, Optional thisR As Integer = 0, Optional thisC As Integer = 0)
        Dim arrcol As ArrayList
        Dim arrrow As ArrayList
        Dim sh As Integer
        Dim tmpRgNode As Xml.XmlElement
        Dim bIsCAError As Boolean = True
        Dim endCalCondition As Object
        Dim BaseT As Integer
        Dim CAOperator As Integer

        Dim m1 As Integer
        Dim m2 As Integer
        Dim n1 As Integer
        Dim n2 As Integer

        Dim hCell As Hashtable
        Dim fValue As Object
        Dim fValue1 As Object

        Dim dvNodes As Xml.XmlNodeList
        Dim dvNode As Xml.XmlElement


        Dim itType As String
        Dim imType As String
        Dim asType As Excel.XlDVAlertStyle
        Dim etType As String
        Dim emType As String
        Dim ibType As Boolean
        Dim isType As Boolean
        Dim ieType As Boolean
        Dim imeType As Excel.XlIMEMode


        Dim processPr As Integer
        Dim processPc As Integer


        tmpRgNode = oDvsNode.SelectSingleNode("rng")

        bIsCAError = True
        With tmpRgNode
            ' Zero-based sheet index for moArrV and for the push call.
            sh = CDbl(.GetAttribute("sh")) - 1
            If thisR > 0 Then
                m1 = thisR : m2 = thisR : n1 = thisC : n2 = thisC
            Else
                m1 = CInt(.GetAttribute("r1")) : n1 = CInt(.GetAttribute("c1"))
                m2 = m1 : n2 = n1
                ' As in calFormatConditions, a missing r2 or c2 is written back into the XML equal
                ' to r1 or c1.
                If Not .Attributes.GetNamedItem("r2") Is Nothing Then m2 = CInt(.GetAttribute("r2")) Else .SetAttribute("r2", m2)
                If Not .Attributes.GetNamedItem("c2") Is Nothing Then n2 = CInt(.GetAttribute("c2")) Else .SetAttribute("c2", n2)
            End If

        End With

        itType = String.Empty '输入信息
        imType = String.Empty '输入信息模式
        etType = String.Empty '出错信息
        emType = String.Empty '出错信息模式
        isType = True '忽略空值
        ibType = False '限制我相似单元格
        ieType = False '警告我无效数据
        imeType = Nothing


        arrcol = moArrV(sh)

        For processPr = m1 To m2
            arrrow = arrcol.Item(processPr)

            For processPc = n1 To n2
                hCell = arrrow.Item(processPc)
                ' Cells with s at or below -3 are skipped, so no verdict is pushed for them.
                If CInt(hCell("s")) <= -3 Then
                    Continue For
                End If

                BaseT = 0
                ' Rules are read in order. A failed type check stops at that dv with a False
                ' verdict; otherwise the verdict is the comparison made by the last dv.
                dvNodes = oDvsNode.SelectNodes("dv")
                For Each dvNode In dvNodes
                    fValue = hCell("v")
                    itType = dvNode.GetAttribute("it") '输入信息
                    imType = dvNode.GetAttribute("im") '输入信息模式
                    asType = dvNode.GetAttribute("as") '出错警告
                    etType = dvNode.GetAttribute("et") '出错信息
                    emType = dvNode.GetAttribute("em") '出错信息模式
                    isType = CBool(dvNode.GetAttribute("ib")) '忽略空值
                    ibType = CBool(dvNode.GetAttribute("si")) '限制我相似单元格
                    ieType = CBool(dvNode.GetAttribute("se")) '警告我无效数据
                    imeType = dvNode.GetAttribute("ime")

                    ' t selects the type check and the compare mode BaseT. 1 (whole number) and 2
                    ' (decimal) compare numerically, 4 and 5 require a date and compare as dates,
                    ' and 6 compares the text length. 0, 3 and 7 make no check and compare the
                    ' values as they are.
                    If dvNode.GetAttribute("t") = 0 Then
                    ElseIf dvNode.GetAttribute("t") = 1 Then '1-整数 
                        BaseT = 1
                        If Not publicCls.IsInteger(fValue) Then
                            bIsCAError = False
                            Exit For
                        End If

                    ElseIf dvNode.GetAttribute("t") = 2 Then '2-小数
                        BaseT = 1
                        If Not publicCls.IsDecimal(fValue) Then
                            bIsCAError = False
                            Exit For
                        End If
                        ' A decimal that passes the check is compared as a Double.
                        fValue = CDbl(fValue)
                    ElseIf dvNode.GetAttribute("t") = 4 Then '4-时间
                        BaseT = 3
                        If Not IsDate(fValue) Then
                            bIsCAError = False
                            Exit For
                        End If
                        If IsDate(fValue) Then
                            fValue = CDate(fValue)
                        End If
                    ElseIf dvNode.GetAttribute("t") = 5 Then '5-日期
                        BaseT = 3
                        If Not IsDate(fValue) Then
                            bIsCAError = False
                            Exit For
                        End If
                        If IsDate(fValue) Then
                            fValue = CDate(fValue)
                        End If
                    ElseIf dvNode.GetAttribute("t") = 6 Then '6-文本长度
                        BaseT = 1
                        ' Text-length rules compare the number of characters, so "abc" is tested
                        ' as 3.
                        fValue = CStr(fValue).Length

                    ElseIf dvNode.GetAttribute("t") = 3 Then
                    ElseIf dvNode.GetAttribute("t") = 7 Then

                    End If
                    CAOperator = CInt(dvNode.GetAttribute("op"))
                    ' Bounds come from the dv's fm i=1 and, for operators 1 and 2, from fm i=2.
                    ' Both are evaluated for this cell and converted the same way as the cell
                    ' value.
                    fValue1 = calFormatConditions_calformula(dvNode.SelectSingleNode("fm[@i=1]"), BaseT, processPr, processPc)
                    If BaseT = 3 And IsDate(fValue1) Then
                        fValue1 = CDate(fValue1)
                    End If
                    If BaseT = 1 Then
                        If IsNumeric(fValue1) Then
                            fValue1 = CDbl(fValue1)
                        Else
                            fValue1 = 0
                        End If
                    End If

                    If CAOperator = 1 Or CAOperator = 2 Then
                        endCalCondition = calFormatConditions_calformula(dvNode.SelectSingleNode("fm[@i=2]"), BaseT, processPr, processPc)
                        If BaseT = 3 And IsDate(endCalCondition) Then
                            endCalCondition = CDate(endCalCondition)
                        End If
                        If BaseT = 1 Then
                            If IsNumeric(endCalCondition) Then
                                endCalCondition = CDbl(endCalCondition)
                            Else
                                endCalCondition = 0
                            End If
                        End If
                    End If

                    ' Uses the same blank-versus-zero matching as calFormatConditions: an empty
                    ' cell tested against 0 takes the threshold.
                    If CStr(fValue) & CStr(fValue1) = "0" Then
                        fValue = fValue1
                    End If

                    '值是否满足条件
                    Select Case CAOperator
                        Case 1 '大于等于 and 小于等于   '"值1" & 运算符 & "值2"
                            ' Uses the same operator codes as conditional formatting; a code not
                            ' listed leaves bIsCAError as it was. As there, a blank bound paired
                            ' with 0 collapses the range to the lower bound.
                            If CStr(endCalCondition) & CStr(fValue1) = "0" Then endCalCondition = fValue1
                            bIsCAError = fValue >= fValue1 And fValue <= endCalCondition
                        Case 3 '等于
                            bIsCAError = fValue = fValue1
                        Case 5 '大于
                            bIsCAError = fValue > fValue1
                        Case 7 '大于等于
                            bIsCAError = fValue >= fValue1
                        Case 6 '小于
                            bIsCAError = fValue < fValue1
                        Case 8 '小于等于
                            bIsCAError = fValue <= fValue1
                        Case 2 '小于 or 大于
                            If CStr(endCalCondition) & CStr(fValue1) = "0" Then endCalCondition = fValue1
                            bIsCAError = fValue < fValue1 Or fValue > endCalCondition
                        Case 4 '不等于
                            bIsCAError = fValue <> fValue1
                    End Select

                Next dvNode

                If TypeName(bIsCAError) = "Boolean" Then
                    ' Sends the zero-based sheet, row and column with the settings read from the
                    ' last dv; imeType goes as an Integer code.
                    PubWeb.PushDv(arrResult, sh, processPr, processPc, itType, imType, asType, etType, emType, isType, ibType, ieType, CInt(imeType), CBool(bIsCAError))
                End If

            Next
        Next


    End Sub

End Class
End Namespace
