' Stand-in for ESCore.ESStdList, a standard (pop-up) list: its query (spec, or all of its data
' table), its rows a page at a time with the filter the user built and the group picked, and the
' values of its grouping fields; from the server stand-in's store.
Imports ESCommon

Partial Public Class ESStdListFld
    ''' <summary>The field whose value a pick returns by default.</summary>
    Public ReadOnly Property isReturnText() As Boolean
        Get
            Return CInt(mRow("returnText")) <> 0
        End Get
    End Property

    ''' <summary>The list is grouped by this field (the tree beside the list).</summary>
    Public ReadOnly Property isGrp() As Boolean
        Get
            Return CInt(mRow("isGrp")) <> 0
        End Get
    End Property

    Public ReadOnly Property RealName() As String
        Get
            Return FldName
        End Get
    End Property
End Class

Partial Public Class ESStdList
    ''' <summary>The list's query: its own spec, or all rows of its data table.</summary>
    Public ReadOnly Property expSpec() As String
        Get
            Return If(CStr(mRow("spec")) <> "", CStr(mRow("spec")), "select * from " & CStr(mRow("dtName")))
        End Get
    End Property

    ''' <summary>The list shows rows only once the user has searched.</summary>
    Public ReadOnly Property showByFilter() As Boolean
        Get
            Return CInt(mRow("showByFilter")) <> 0
        End Get
    End Property

    Public ReadOnly Property hasGrp() As Boolean
        Get
            Return mFlds.Exists(Function(f) f.isGrp)
        End Get
    End Property

    ''' <summary>
    ''' One page (1-based) of the rows of spec, the list's fields as columns (named by their display
    ''' names). filter: &lt;filter&gt;&lt;cond rtfId op op1 v1 v2/&gt; as the filter page writes it;
    ''' grpFilter: &lt;conds&gt;&lt;cond f (field) v/&gt;; {F&lt;field&gt;} in spec stands for that field of record kk.
    ''' </summary>
    Public Function Execute(ByVal spec As String, ByVal pageSize As Integer, ByVal page As Integer, ByVal grpFilter As String,
            ByVal filter As String, ByVal rtId As String, ByVal kk As String, ByVal conn As dhRichClient3.cConnection,
            ByVal ordFld As String, ByVal ordBy As Integer, ByRef count As Integer) As IRecordset
        mErrNumber = 0
        Dim args As New List(Of Object)
        Dim src As String = "(" & ESRuleAgent.BindFields(spec, kk, conn, args) & ")"
        Dim sel As New List(Of String), where As New List(Of String), ord As String = ""
        For Each f As ESStdListFld In mFlds
            sel.Add("""" & f.FldName & """ as """ & f.dispName & """")
            If ordFld = f.dispName OrElse ordFld = f.FldName Then ord = " order by """ & f.FldName & """" & If(ordBy = 2, " desc", "")
        Next
        For Each spc As String In New String() {filter, grpFilter}
            If String.IsNullOrEmpty(spc) Then Continue For
            Dim d As New Xml.XmlDocument
            d.LoadXml(spc)
            For Each c As Xml.XmlElement In d.SelectNodes("//cond")
                Dim f As ESStdListFld = mFlds.Find(Function(x) CStr(x.FldId) = c.GetAttribute("rtfId") OrElse x.FldName = c.GetAttribute("f"))
                If f Is Nothing Then Continue For
                Dim col As String = """" & f.FldName & """", p As String = "@p" & args.Count
                Dim op As String = If(c.HasAttribute("op1"), c.GetAttribute("op1"), c.GetAttribute("op"))
                Select Case op
                    Case "=", "<>", ">", ">=", "<", "<="
                        where.Add(col & " " & op & " " & p)
                        args.Add(If(c.HasAttribute("v1"), c.GetAttribute("v1"), c.GetAttribute("v")))
                    Case "between"
                        where.Add(col & " between " & p & " and @p" & (args.Count + 1))
                        args.Add(c.GetAttribute("v1")) : args.Add(c.GetAttribute("v2"))
                    Case "like"
                        where.Add(col & " like " & p)
                        args.Add("%" & c.GetAttribute("v1") & "%")
                    Case "is not null"
                        where.Add("coalesce(" & col & ", '') <> ''")
                    Case "is null"
                        where.Add("coalesce(" & col & ", '') = ''")
                End Select
            Next
        Next
        Dim sql As String = " from " & src & If(where.Count > 0, " where " & String.Join(" and ", where), "")
        count = CInt(Store.Scalar("select count(*)" & sql, args.ToArray()))
        Dim lim As String = If(pageSize > 0, " limit " & pageSize & " offset " & (Math.Max(page, 1) - 1) * pageSize, "")
        Return New IRecordset(Store.Query("select " & String.Join(", ", sel) & sql & ord & lim, args.ToArray()), count)
    End Function

    ''' <summary>The distinct values of the grouping fields (columns named by their display names).</summary>
    Public Function ExecuteGrp(ByVal spec As String, Optional ByVal p2 As Object = Nothing, Optional ByVal p3 As Object = Nothing,
            Optional ByVal p4 As Object = Nothing, Optional ByVal rtId As String = "", Optional ByVal kk As String = "",
            Optional ByVal conn As dhRichClient3.cConnection = Nothing) As IRecordset
        mErrNumber = 0
        Dim args As New List(Of Object)
        Dim cols As New List(Of String)
        For Each f As ESStdListFld In mFlds.FindAll(Function(x) x.isGrp)
            cols.Add("coalesce(""" & f.FldName & """, '') as """ & f.dispName & """")
        Next
        If cols.Count = 0 Then Return New IRecordset()
        Return New IRecordset(Store.Query("select distinct " & String.Join(", ", cols) & " from (" & ESRuleAgent.BindFields(spec, kk, conn, args) &
                                          ") order by 1", args.ToArray()))
    End Function
End Class
