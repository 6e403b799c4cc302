' Stand-in for ESSa10's departments and roles as the next-task user picker reads them
' (ESDepts.GetAllInDepts, ESRoles.GetAllInRoles), on the server stand-in's store. Id lists are
' comma separated; an empty list means all.
Imports ESCommon

Partial Public Class ESDepts
    ''' <summary>The departments in the id list, parents first.</summary>
    Public Sub GetAllInDepts(ByVal ids As Object, ByVal p2 As Object)
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from depts where @p0 = '' or instr(',' || @p0 || ',', ',' || id || ',') > 0 order by parentId, id",
                                             If(ids Is Nothing, "", CStr(ids))).Rows
            Dim d As New ESDept
            d.Fill(r)
            mItems.Add(d)
        Next
    End Sub
End Class

Partial Public Class ESRoles
    ''' <summary>The roles in the id list.</summary>
    Public Sub GetAllInRoles(ByVal ids As Object, ByVal p2 As Object, ByVal b3 As Boolean)
        Load("select * from roles where @p0 = '' or instr(',' || @p0 || ',', ',' || id || ',') > 0 order by id", If(ids Is Nothing, "", CStr(ids)))
    End Sub
End Class
