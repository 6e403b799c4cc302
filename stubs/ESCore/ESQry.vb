' Stand-in for ESCore.ESQry, a saved query view: the view's rows come from its query over the
' server stand-in's store (table qrys: id, name, sqlText, canExport).
Imports ESCommon

Partial Public Class ESQry
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mRow As DataRow

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>Finds a view by id (mode 1).</summary>
    Public Function GetOne(ByVal mode As Integer, ByVal id As Object, ByVal userId As Integer, ByVal b4 As Boolean) As Boolean
        Dim t As DataTable = Store.Query("select * from qrys where id = @p0", CStr(id))
        If t.Rows.Count = 0 Then
            Return Fail(301, "查询 " & CStr(id) & " 不存在。")
        End If
        mErrNumber = 0
        mRow = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property Name() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    Public ReadOnly Property bExport() As Boolean
        Get
            Return CInt(mRow("canExport")) <> 0
        End Get
    End Property

    ''' <summary>One page (1-based; pageSize 0 = all) of the view's rows, filtered by the conds XML
    ''' of filter and grpFilter (cond f = column name or "F" + 1-based column number), sorted by
    ''' ordByFld (ordBy 1 = ascending, 2 = descending). totalCount receives the number of matching rows.</summary>
    Public Function GetData(ByVal viewId As Integer, ByVal pageSize As Integer, ByVal pageIndex As Integer, ByVal filter As String,
                            ByVal grpFilter As String, ByVal b6 As Boolean, ByRef colNames As String, ByVal ordByFld As String,
                            ByVal ordBy As Integer, ByRef totalCount As Integer) As IRecordset
        mErrNumber = 0
        If mRow Is Nothing OrElse CInt(mRow("id")) <> viewId Then
            If Not GetOne(1, viewId, CInt(Val(mState.userId)), False) Then Return Nothing
        End If
        Dim src As String = "(" & CStr(mRow("sqlText")) & ")"
        Dim cols As DataColumnCollection = Store.Query("select * from " & src & " where 0").Columns
        Dim where As New List(Of String), args As New List(Of Object)
        For Each spec As String In New String() {filter, grpFilter}
            If String.IsNullOrEmpty(spec) Then Continue For
            Dim d As New Xml.XmlDocument
            d.LoadXml(spec)
            For Each c As Xml.XmlElement In d.SelectNodes("//cond")
                Dim col As String = ColumnOf(cols, c.GetAttribute("f"))
                If col Is Nothing Then Continue For
                Dim op As String = c.GetAttribute("op")
                If Array.IndexOf(New String() {"=", "<>", ">", "<", ">=", "<=", "like"}, op) < 0 Then op = "="
                where.Add("""" & col & """ " & op & " @p" & args.Count)
                args.Add(c.GetAttribute("v"))
            Next
        Next
        Dim sql As String = "select " & If(b6 AndAlso CStr(mRow("grpCols")) <> "", "distinct " & CStr(mRow("grpCols")), "*") & " from " & src & If(where.Count > 0, " where " & String.Join(" and ", where), "")
        totalCount = CInt(Store.Scalar("select count(*) from (" & sql & ")", args.ToArray()))
        Dim ord As String = ColumnOf(cols, ordByFld)
        If ord IsNot Nothing Then sql &= " order by """ & ord & """" & If(ordBy = 2, " desc", "")
        If pageSize > 0 Then sql &= " limit " & pageSize & " offset " & (Math.Max(pageIndex, 1) - 1) * pageSize
        Return New IRecordset(Store.Query(sql, args.ToArray()), totalCount)
    End Function

    Private Shared Function ColumnOf(ByVal cols As DataColumnCollection, ByVal f As String) As String
        If String.IsNullOrEmpty(f) Then Return Nothing
        If cols.Contains(f) Then Return cols(f).ColumnName
        If f.StartsWith("F") AndAlso IsNumeric(f.Substring(1)) AndAlso CInt(f.Substring(1)) >= 1 AndAlso CInt(f.Substring(1)) <= cols.Count Then Return cols(CInt(f.Substring(1)) - 1).ColumnName
        Return Nothing
    End Function

    ''' <summary>Writes the view's rows that exportPara ("key|value;..." as the view page keeps it)
    ''' names, the current page or all of them, to a tab-separated text file.</summary>
    Public Function getTxTFile(ByVal exportPara As String, ByVal filePath As String, ByVal exportAll As Boolean) As Boolean
        Dim p As New Dictionary(Of String, String)
        For Each kv As String In exportPara.Split(";"c)
            Dim i As Integer = kv.IndexOf("|"c)
            If i > 0 Then p(kv.Substring(0, i)) = kv.Substring(i + 1)
        Next
        Dim total As Integer
        Dim rs As IRecordset = GetData(CInt(p("viewId")), If(exportAll, 0, CInt(p("iPageSize"))), CInt(p("CurrentPageIndex")),
                                       p("sFilter"), p("sGrpFilter"), False, "", p("OrdByFld="), CInt(Val(p("OrdBy"))), total)
        If rs Is Nothing Then Return False
        Dim sb As New Text.StringBuilder
        Dim line As New List(Of String)
        For i As Integer = 0 To rs.FieldCount - 1
            line.Add(rs.FieldName(i))
        Next
        sb.AppendLine(String.Join(vbTab, line))
        Do While Not rs.EOF
            line.Clear()
            For i As Integer = 0 To rs.FieldCount - 1
                line.Add(CStr(rs.Fields(i)))
            Next
            sb.AppendLine(String.Join(vbTab, line))
            rs.moveNext()
        Loop
        IO.File.WriteAllText(filePath, sb.ToString(), Text.Encoding.UTF8)
        Return True
    End Function
End Class
