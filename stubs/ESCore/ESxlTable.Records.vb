' Stand-in for ESCore's ESxlTable.GetData as the record list asks for it (no work-item state): the
' records of a template with the values of this table, from the server stand-in's store.
Imports ESCommon

Partial Public Class ESxlTable
    ' The record columns a list may show (the names of the user's column settings) and what they read.
    Private Shared ReadOnly RecCols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"lockstate", "case when c.lockState = 0 then '' else '已锁定' end"}, {"fillDate", "c.creDate"}, {"FillUserName", "ifnull(cu.name, '')"},
        {"lstFillDate", "c.updDate"}, {"lstFillerName", "ifnull(uu.name, '')"}}

    ''' <summary>
    ''' Without rcId: the template's records, one page sorted by a shown column, with the key columns
    ''' (_rcId, _wiId = the user's last finished work item, _lockState, _lstFiller, _first, _upd and _del = his rights to update and delete),
    ''' the columns of showFields, and for "datatable" this table's fields of row 1, of the records
    ''' that match grpFilter and cond (CondSql). With rcId: the rows of this table in that record.
    ''' Number fields are number columns.
    ''' </summary>
    Private Function Records(ByVal userId As Integer, ByVal rcId As String, ByVal showFields As String, ByVal ordByFld As String,
            ByVal ordBy As Integer, ByVal pageSize As Integer, ByVal pageIndex As Integer, ByRef totalCount As Integer,
            Optional ByVal grpFilter As String = "", Optional ByVal cond As String = "") As IRecordset
        Dim flds As DataTable = Store.Query("select id, name, bt from xlFields where tId = @p0 order by id", Id)
        Dim t As DataTable
        Dim fldRow As Integer = 1
        If rcId <> "" Then
            t = Store.Query("select distinct rcId as _rcId, rowNo as _rowNum from caseData where rcId = @p0 and tId = @p1 order by rowNo", rcId, Id)
            fldRow = 0
        Else
            Dim acl As ESTmpAci = ESTmpAci.OfUser(CStr(mRow("rtId")), userId)
            Dim sel As String = "c.rcId as _rcId, ifnull(w.wiId, '') as _wiId, c.lockState as _lockState," &
                " ifnull(w.userId, ifnull(c.updBy, c.creBy)) as _lstFiller, ifnull(w.isFirst, 0) as _first, " & If(acl.u, 1, 0) & " as _upd, " & If(acl.d, 1, 0) & " as _del"
            Dim names As New List(Of String)
            Dim x As New System.Xml.XmlDocument
            If showFields <> "" Then x.LoadXml(showFields) Else x.LoadXml("<field/>")
            For Each c As System.Xml.XmlElement In x.DocumentElement.SelectNodes("c")
                Dim expr As String = Nothing
                If c.InnerText.ToLower() = "datatable" Then names.Add("") : Continue For
                If Not RecCols.TryGetValue(c.InnerText, expr) Then Continue For
                sel &= ", " & expr & " as c" & names.Count
                names.Add(If(c.GetAttribute("fldName") <> "", c.GetAttribute("fldName"), c.InnerText))
            Next
            Dim args As New List(Of Object) From {CStr(mRow("rtId")), userId}
            Dim where As String = CondSql(args, grpFilter, cond)
            t = Store.Query("select " & sel & " from cases c left join users cu on cu.id = c.creBy left join users uu on uu.id = c.updBy" &
                " left join workItems w on w.wiId = (select wiId from workItems where rcId = c.rcId and userId = @p1 and state = 2 order by comDate desc limit 1)" &
                " where c.rtId = @p0" & where & " order by c.rcId", args.ToArray())
            For i As Integer = 0 To names.Count - 1
                If names(i) <> "" AndAlso Not t.Columns.Contains(names(i)) Then t.Columns("c" & i).ColumnName = names(i)
            Next
            If Not names.Contains("") Then flds.Rows.Clear()
        End If
        For Each f As DataRow In flds.Rows
            Dim col As String = CStr(f("name"))
            If t.Columns.Contains(col) Then Continue For
            t.Columns.Add(col, If(CInt(f("bt")) = 1, GetType(Double), GetType(String)))
            For Each r As DataRow In t.Rows
                Dim v As Object = Store.Scalar("select v from caseData where rcId = @p0 and tId = @p1 and fldId = @p2 and rowNo = @p3",
                                               r("_rcId"), Id, f("id"), If(fldRow = 0, r("_rowNum"), fldRow))
                r(col) = If(CInt(f("bt")) = 1 AndAlso Not IsNumeric(v), DBNull.Value, v)
            Next
        Next
        totalCount = t.Rows.Count
        Dim dv As New DataView(t)
        If ordByFld <> "" AndAlso t.Columns.Contains(ordByFld) Then dv.Sort = "[" & ordByFld & "]" & If(ordBy = CESEnum_OrdType.esOrdDesc, " desc", "")
        Dim page As DataTable = t.Clone()
        Dim first As Integer = If(pageSize > 0, (Math.Max(pageIndex, 1) - 1) * pageSize, 0)
        For i As Integer = first To Math.Min(dv.Count, If(pageSize > 0, first + pageSize, dv.Count)) - 1
            page.ImportRow(dv(i).Row)
        Next
        Return New IRecordset(page, totalCount)
    End Function
End Class
