Imports System.Xml

Namespace ESWeb10
''' <summary>规则的种类（ESRules 过滤条件的 RuleType），manual 也是手动执行的操作号</summary>
Public Enum RulesType
    ''' <summary>
    ''' GetQryRules compares this number with the comma list in a rule's Op.
    ''' </summary>
    manual = 0
End Enum

''' <summary>保存前计算的规则</summary>
Public Enum RType
    ''' <summary>
    ''' Rule_Apply queries this type second, between manual rules and filter-save rules.
    ''' </summary>
    Calulate = 1
End Enum

''' <summary>
''' 规则：取表单的手动规则、字段触发的规则、树参数，并执行规则（把规则给出的值填入字段，重算公式）。
''' 规则的内容（ESRuleQry.Spec）：&lt;sets&gt;&lt;set i="字段号"&gt;公式&lt;/set&gt;&lt;/sets&gt;，公式中 {名称} 为输入变量。
''' </summary>
Public Class Rules
    ''' <summary>
    ''' Rule_Apply resets errNumber to 0 and errDesc to "" on each call. On any exception it sets
    ''' them to -1 and the exception message.
    ''' </summary>
    Public errNumber As Integer
    Public errDesc As String = ""

    ''' <summary>ruleQrys 中在操作 type 上执行的规则：sIds 得到编号，sNames 得到名称（两个同序的逗号列表）</summary>
    Public Shared Sub GetQryRules(ByVal ruleQrys As ESCore.ESRules, ByRef sIds As String, ByVal type As Object, ByRef sNames As String)
        ' Items are indexed from 1. Converting type with CInt and then CStr lets an enum or a
        ' number be compared as digit text against the comma list in Op. sIds and sNames are fed
        ' from the same matching item in the same pass, which keeps them in step.
        For i As Integer = 1 To ruleQrys.Count
            If inc.pubfunc.f_itemExists(CStr(CInt(type)), ruleQrys.item(i).Op, ",") Then
                inc.pubfunc.f_appItemToList(ruleQrys.item(i).RuleId, sIds, ",")
                inc.pubfunc.f_appItemToList(ruleQrys.item(i).RuleName, sNames, ",")
            End If
        Next
    End Sub

    ''' <summary>字段 sFlds（逗号列表）改变时要执行的规则（f@rules），加入 strRules</summary>
    Public Shared Sub GetRules(ByRef strRules As String, ByVal sFlds As String, ByVal tsNode As XmlElement)
        If String.IsNullOrEmpty(sFlds) Then Exit Sub
        ' Field numbers are trimmed, so "1, 2" matches fields 1 and 2. A field that is not found,
        ' or has no rules attribute, is skipped.
        For Each fid As String In sFlds.Split(","c)
            Dim f As XmlElement = tsNode.SelectSingleNode("t/f[@i='" & fid.Trim() & "']")
            If f Is Nothing OrElse f.GetAttribute("rules") = "" Then Continue For
            For Each ruleId As String In f.GetAttribute("rules").Split(","c)
                inc.pubfunc.f_appItemToList(ruleId, strRules, ",")
            Next
        Next
    End Sub

    ''' <summary>
    ''' 树参数的值：sPara 为字段坐标 "表页(0 起):行:列"（ES.Field.coordinatesEx），行或列为 n 时取当前行（列），
    ''' 为 "a-b" 时取该范围的各值，以 ":" 连接。
    ''' </summary>
    Public Shared Function getTreeParams(ByVal sPara As String, ByVal arrV As ArrayList, ByVal r As Integer, ByVal c As Integer) As String
        ' For example, sPara "0:n:2-4" with r = 5 reads sheet 0, row 5, columns 2 to 4 and returns
        ' "v2:v3:v4". Fewer than three parts returns "", and a cell without "v" adds an empty
        ' item. The sheet index here starts at 0.
        Dim a() As String = sPara.Split(":"c)
        If a.Length < 3 Then Return ""
        Dim sheet As ArrayList = arrV(CInt(a(0)))
        Dim r1, r2, c1, c2 As Integer
        span_(a(1), r, r1, r2)
        span_(a(2), c, c1, c2)
        Dim vals As New List(Of String)
        For i As Integer = r1 To r2
            For j As Integer = c1 To c2
                vals.Add(CStr(PubWeb.getProp(sheet(i)(j), "v", "")))
            Next
        Next
        Return String.Join(":", vals)
    End Function

    Private Shared Sub span_(ByVal s As String, ByVal cur As Integer, ByRef x1 As Integer, ByRef x2 As Integer)
        ' "n" uses the current position, "a-b" gives a to b, and a plain number gives a single
        ' position. If a is greater than b, the loops run zero times.
        If s = "n" Then
            x1 = cur : x2 = cur
        ElseIf s.Contains("-") Then
            x1 = CInt(s.Split("-"c)(0)) : x2 = CInt(s.Split("-"c)(1))
        Else
            x1 = CInt(s) : x2 = x1
        End If
    End Sub

    ''' <summary>
    ''' 执行规则 sRuleIds（逗号列表）：每个规则按其内容计算值并填入字段；给出 sh、r..r2 时，明细字段只填这些行。
    ''' 受影响的公式随后重算，变化记入 book.mhResult。输入变量取自 inputsNode（allInputVars/InputVars[@id]/InputVar[@name]）。
    ''' </summary>
    Public Function Rule_Apply(ByVal useBy As String, ByVal sRuleIds As String, ByVal inputsNode As XmlElement, ByVal conn As connInfo,
            ByVal rm As System.Resources.ResourceManager, ByVal book As BaseBook, ByRef noRecalc As Boolean, ByRef expand As Boolean, ByVal bFirst As Boolean,
            ByVal sh As Integer, ByVal r As Integer, ByVal c As Integer, ByVal r2 As Integer, ByVal c2 As Integer) As Boolean
        errNumber = 0
        errDesc = ""
        Try
            If inputsNode Is Nothing Then inputsNode = book.moRulesInputsRoot
            ' A Nothing list becomes a single empty id. Ids are matched exactly, without trimming.
            Dim ids As New List(Of String)(If(sRuleIds, "").Split(","c))
            Dim oRules As New ESCore.ESRules
            oRules.conn(conn.m_state)
            ' The three rule types are queried in turn with the same filter. A requested id is
            ' applied in every pass that returns it, in the order the query lists it. wftId is
            ' added to the filter only when it is above 0.
            For Each type As Integer In {RulesType.manual, RType.Calulate, ESCore.Enum_esRuleType.esrule_filterSave}
                Dim filter As ESCore.CESType_FilterRule
                filter.rtIds = book.BookProp.RtId
                filter.RuleType = CStr(type)
                If book.BookProp.wftId > 0 Then filter.wftId = book.BookProp.wftId
                oRules.setFilter(filter)
                oRules.GetAllRuleQrys(conn.conn)
                For i As Integer = 1 To oRules.Count
                    If ids.Contains(oRules.item(i).RuleId) Then applyOne_(oRules.item(i), inputsNode, book, sh, r, r2)
                Next
            Next
            ' Formulas are recalculated once, after all rules have written their values, and only
            ' if the book reports that they are needed.
            If book.NeedCalFormulas Then book.CalFormulas()
            Return True
        Catch ex As Exception
            errNumber = -1
            errDesc = ex.Message
            Return False
        End Try
    End Function

    Private Sub applyOne_(ByVal rule As ESCore.ESRuleQry, ByVal inputsNode As XmlElement, ByVal book As BaseBook, ByVal sh As Integer, ByVal r As Integer, ByVal r2 As Integer)
        Dim doc As New XmlDocument
        ' Bad XML in Spec throws, and Rule_Apply reports the failure.
        doc.LoadXml(rule.Spec)
        For Each st As XmlElement In doc.DocumentElement.SelectNodes("set")
            ' The field's attributes give its base type (bt), its sheet counted from 1 (sh), and
            ' its cell range r1..r2 by c1..c2.
            Dim f As XmlElement = book.moTsNode.SelectSingleNode("t/f[@i='" & st.GetAttribute("i") & "']")
            If f Is Nothing Then Continue For
            Dim bt As Integer = CInt(f.GetAttribute("bt"))
            Dim expr As String = st.InnerText
            For Each iv As XmlElement In inputsNode.SelectNodes("InputVars[@id='" & rule.RuleId & "']/InputVar")
                Dim v As String = iv.InnerText
                ' An input goes into the expression unquoted only when its bt is "1" and the value
                ' is numeric. For example, qty = 5 turns "{qty}*2" into "5*2". Anything else is
                ' wrapped in quotes with inner quotes doubled.
                If iv.GetAttribute("bt") <> "1" OrElse Not IsNumeric(v) Then v = """" & PubWeb.instead(v, 2) & """"
                expr = expr.Replace("{" & iv.GetAttribute("name") & "}", v)
            Next
            ' Any "{" left after substitution, whether an unresolved variable or a literal brace,
            ' aborts the rule with its name and the expression.
            If expr.Contains("{") Then Throw New Exception(rule.RuleName & ": " & expr)
            Dim cal As ESCal10.Calculator = New ESCal10.CalculatorClass
            ' The expression is calculated once per set, and the same value is written to every
            ' cell of the field.
            Dim val As String = ESCalculator.clearDblMarks(cal.Calculate(expr, bt, False), "cal")
            Dim fsh As Integer = CInt(f.GetAttribute("sh"))
            Dim fr1 As Integer = CInt(f.GetAttribute("r1")), fr2 As Integer = CInt(f.GetAttribute("r2"))
            ' sh is compared with the field's own sh attribute, so it uses the same numbering.
            ' Narrowing applies only to multi-row fields when r > 0. For example, rows 3..10 with
            ' r = 5 and r2 = 0 give 5..5, and with r2 = 7 they give 5..7.
            If sh = fsh AndAlso r > 0 AndAlso fr2 > fr1 Then
                fr1 = Math.Max(fr1, r)
                fr2 = Math.Min(fr2, Math.Max(r, r2))
            End If
            For row As Integer = fr1 To fr2
                For col As Integer = CInt(f.GetAttribute("c1")) To CInt(f.GetAttribute("c2"))
                    ' ArrV and mhResult use sheet fsh - 1. Each written cell is passed to
                    ' getNeedCalCellsByParam with mhFormulaCells, ahead of the single
                    ' recalculation in Rule_Apply.
                    Dim h As Hashtable = book.ArrV(fsh - 1)(row)(col)
                    Dim txt As String = ""
                    book.moFormat.getValByStyle(f.GetAttribute("i"), val, txt)
                    h("v") = val
                    h("txt") = txt
                    PubWeb.PushV(book.mhResult, fsh - 1, row, col, val, txt)
                    book.moCalculator.getNeedCalCellsByParam(fsh, row, col, book.mhFormulaCells)
                Next
            Next
            ' One debug line is appended for each set that is applied.
            book.moDebug.Message &= rule.RuleName & ": F" & f.GetAttribute("i") & "=" & val & vbCrLf
        Next
    End Sub
End Class
End Namespace
