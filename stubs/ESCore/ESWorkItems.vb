' Stand-in for ESCore's work-item lists (ESWorkItems, ESxlTable.GetData) and their states, read
' from the server stand-in's store. A work item's state: 0 waiting, 1 in progress, 2 done;
' state1: 1 when the user has taken it (opened it), 0 when free.
Imports ESCommon

Public Enum CESEnum_wiState
    wistateNothing = -1
    estate_Init = 0
    wi_state0 = 0
    ' Taken out to be filled away from the site (in progress), as the left frame asks for it.
    esWiState_OnTaskDrive = 1
    esWiSate_notOnLine = 1
    wi_open_all = 3
    All = 4
End Enum

Public Enum CESEnum_wiState1
    ws1None = -1
    wi_State_Nil = -1
    estate_Free = 0
    wi_appoint = 1
End Enum

Public Enum CESEnum_OrdType
    esOrdAsc = 1
    esOrdDesc = 2
End Enum

Partial Public Class ESWorkItems
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState

    ''' <summary>SQL: template c.rtId is one that user has given his deputy (sphere 1: all, else tmpIds; deputy 0: none), both SQL expressions.</summary>
    Friend Shared Function GivenToDeputy(ByVal user As String, ByVal deputy As String) As String
        Return "(" & deputy & " = 0 or exists (select 1 from agents a where a.clientId = " & user & " and a.agentUserId = " & deputy &
            " and (a.sphere = 1 or instr(',' || a.tmpIds || ',', ',' || c.rtId || ',') > 0)))"
    End Function

    Public Sub connect(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>A user's work items in a state (0 waiting, 1 in progress, wi_open_all both), one page of them; for his deputy replacerId, those of the templates given to him.</summary>
    Public Function GetList(ByVal userId As Integer, ByVal state As CESEnum_wiState, Optional ByVal p3 As Object = Nothing,
            Optional ByVal pageSize As Integer = 0, Optional ByVal pageIndex As Integer = 1, Optional ByVal showFields As String = "",
            Optional ByVal ordByFld As String = "", Optional ByVal ordBy As CESEnum_OrdType = 0, Optional ByVal replacerId As Integer = 0,
            Optional ByRef totalCount As Integer = 0, Optional ByVal p11 As Object = Nothing) As IRecordset
        Return Query(userId, state, CESEnum_wiState1.wi_State_Nil, "", "", "", showFields, ordByFld, ordBy, pageSize, pageIndex, totalCount, , , replacerId)
    End Function

    ' The columns a list may show: the names of the user's column settings and what they read.
    Private Shared ReadOnly Cols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"tName", "w.tName"}, {"CreByName", "ifnull(u.name, '')"}, {"CreDate", "c.creDate"}, {"wiDesc", "w.wiDesc"},
        {"dlDate", "w.dlDate"}, {"ComDate", "w.comDate"}}

    ''' <summary>
    ''' Work items with their records: the key columns (_rcId, _wiId, _state1, _first, _dlDate), the
    ''' columns of showFields (XML of c elements, named by their fldName) and _comDate, sorted by a shown column.
    ''' </summary>
    Friend Shared Function Query(ByVal userId As Integer, ByVal state As CESEnum_wiState, ByVal state1 As CESEnum_wiState1,
            ByVal rtId As String, ByVal rcId As String, ByVal wiId As String, ByVal showFields As String, ByVal ordByFld As String,
            ByVal ordBy As Integer, ByVal pageSize As Integer, ByVal pageIndex As Integer, ByRef totalCount As Integer,
            Optional ByVal grpFilter As String = "", Optional ByVal cond As String = "", Optional ByVal agentId As Integer = 0) As IRecordset
        Dim sel As String = "w.rcId as _rcId, w.wiId as _wiId, w.state1 as _state1, w.isFirst as _first, w.dlDate as _dlDate"
        Dim names As New List(Of String)
        Dim order As String = "w.creDate, w.wiId"
        If showFields <> "" Then
            Dim x As New System.Xml.XmlDocument
            x.LoadXml(showFields)
            For Each c As System.Xml.XmlElement In x.DocumentElement.SelectNodes("c")
                Dim expr As String = Nothing
                If Not Cols.TryGetValue(c.InnerText, expr) Then Continue For
                sel &= ", " & expr & " as c" & names.Count
                Dim name As String = If(c.GetAttribute("fldName") <> "", c.GetAttribute("fldName"), c.InnerText)
                If String.Compare(name, ordByFld, True) = 0 Or String.Compare(c.InnerText, ordByFld, True) = 0 Then
                    order = expr & If(ordBy = CESEnum_OrdType.esOrdDesc, " desc", "") & ", w.wiId"
                End If
                names.Add(name)
            Next
        End If
        sel &= ", w.comDate as _comDate"
        Dim args As New List(Of Object) From {userId, rtId, rcId, wiId, CInt(state1), agentId}
        Dim where As String = " from workItems w join cases c on c.rcId = w.rcId left join users u on u.id = c.creBy" &
            " where w.userId = @p0 and (@p1 = '' or c.rtId = @p1) and (@p2 = '' or w.rcId = @p2) and (@p3 = '' or w.wiId = @p3)" &
            " and (@p4 < 0 or w.state1 = @p4) and " & GivenToDeputy("w.userId", "@p5") & " and w.state " &
            If(state = CESEnum_wiState.wi_open_all, "in (0, 1)", If(state = CESEnum_wiState.All, ">= 0", "= " & CInt(state))) &
            ESxlTable.CondSql(args, grpFilter, cond)
        totalCount = CInt(Store.Scalar("select count(*)" & where, args.ToArray()))
        Dim page As String = ""
        If pageSize > 0 Then page = " limit " & pageSize & " offset " & (Math.Max(pageIndex, 1) - 1) * pageSize
        Dim t As DataTable = Store.Query("select " & sel & where & " order by " & order & page, args.ToArray())
        For i As Integer = 0 To names.Count - 1
            If Not t.Columns.Contains(names(i)) Then t.Columns("c" & i).ColumnName = names(i)
        Next
        Return New IRecordset(t, totalCount)
    End Function
End Class

Partial Public Class ESxlTable
    Inherits ESCommon.ESObject

    ''' <summary>
    ''' The records of this table's template that have work items of the user in the given states
    ''' (a page of them; with rcId or wiId, that record or item), of those whose fields match the
    ''' conditions of grpFilter and cond (CondSql). Work items belong to a record's first table; the
    ''' other tables list the rows of record rcId (none without it).
    ''' </summary>
    Public Function GetData(ByVal userId As Integer, Optional ByVal grpFilter As String = "", Optional ByVal rcId As String = "",
            Optional ByVal tid As Integer = 0, Optional ByVal pageSize As Integer = 0, Optional ByVal pageIndex As Integer = 1,
            Optional ByVal cond As String = "", Optional ByVal showFields As String = "", Optional ByVal state As CESEnum_wiState = 0,
            Optional ByVal state1 As CESEnum_wiState1 = 0, Optional ByVal wiId As String = "", Optional ByRef titleCols As String = "",
            Optional ByVal ordByFld As String = "", Optional ByVal ordBy As Integer = 0, Optional ByRef totalCount As Integer = 0) As IRecordset
        Dim rtId As String = CStr(mRow("rtId"))
        If state = CESEnum_wiState.wistateNothing Then Return Records(userId, rcId, showFields, ordByFld, ordBy, pageSize, pageIndex, totalCount, grpFilter, cond)
        If CInt(Store.Scalar("select min(id) from xlTables where rtId = @p0", rtId)) <> Id Then
            Return If(String.IsNullOrEmpty(rcId), New IRecordset(), Records(userId, rcId, "", ordByFld, ordBy, 0, 1, totalCount))
        End If
        Return ESWorkItems.Query(userId, state, state1, rtId, If(rcId, ""), If(wiId, ""), showFields, ordByFld, ordBy, pageSize, pageIndex, totalCount, grpFilter, cond)
    End Function

    ''' <summary>
    ''' The conditions of the conds XML of each spec (cond f = a field's name or "F" and its id, op, v) as
    ''' SQL on the record c: each a match on that field's value, as ESQry.GetData does; values go to args.
    ''' </summary>
    Friend Shared Function CondSql(ByVal args As List(Of Object), ByVal ParamArray specs() As String) As String
        Dim sql As String = ""
        For Each spec As String In specs
            If String.IsNullOrEmpty(spec) Then Continue For
            Dim d As New Xml.XmlDocument
            d.LoadXml(spec)
            For Each c As Xml.XmlElement In d.SelectNodes("//cond")
                Dim op As String = c.GetAttribute("op")
                If Array.IndexOf(New String() {"=", "<>", ">", "<", ">=", "<=", "like"}, op) < 0 Then op = "="
                sql &= " and exists (select 1 from caseData d join xlFields f on f.id = d.fldId join xlTables x on x.id = f.tId where d.rcId = c.rcId" &
                       " and x.rtId = c.rtId and (f.name = @p" & args.Count & " or 'F' || f.id = @p" & args.Count & ") and d.v " & op & " @p" & (args.Count + 1) & ")"
                args.Add(c.GetAttribute("f"))
                args.Add(c.GetAttribute("v"))
            Next
        Next
        Return sql
    End Function
End Class
