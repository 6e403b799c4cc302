' Stand-in for ESSa10's users, departments and roles as the next-task user picker reads them
' (ESUsers.GetAllInUsers/GetAllInRole, ESDepts.GetAllInDepts, ESRoles.GetAllInRoles), on the
' server stand-in's store. Id lists are comma separated; an empty list means all.
Imports ESCommon

Partial Public Class ESUser
    Public ReadOnly Property deptId() As Integer
        Get
            Return If(IsDBNull(mRow("deptId")), 0, CInt(mRow("deptId")))
        End Get
    End Property
End Class

Partial Public Class ESUsers
    Private Sub Fill(ByVal t As DataTable)
        mItems.Clear()
        For Each r As DataRow In t.Rows
            mItems.Add(New ESUser With {.mRow = r})
        Next
    End Sub

    ''' <summary>The users whose ids are in the list.</summary>
    Public Function GetAllInUsers(ByVal ids As Object, ByVal p2 As Object) As Boolean
        Fill(Store.Query("select * from users where @p0 = '' or instr(',' || @p0 || ',', ',' || id || ',') > 0 order by id", If(ids Is Nothing, "", CStr(ids))))
        Return True
    End Function

    ''' <summary>The members of a role.</summary>
    Public Sub GetAllInRole(ByVal roleId As Integer, ByVal rtId As String)
        Fill(Store.Query("select u.* from users u join userRoles r on r.userId = u.id where r.roleId = @p0 order by u.id", roleId))
    End Sub
End Class

Partial Public Class ESDept
    Public Property Id As String
    Public Property Name As String
    Public Property superId As Object
End Class

Partial Public Class ESDeptClass
    Inherits ESDept
End Class

''' <summary>Departments, 1-based.</summary>
Partial Public Class ESDepts
    Private mItems As New List(Of ESDept)

    Public Sub conn(ByVal m_state As CESType_ConnState)
    End Sub

    ''' <summary>The departments in the id list, parents first.</summary>
    Public Sub GetAllInDepts(ByVal ids As Object, ByVal p2 As Object)
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from depts where @p0 = '' or instr(',' || @p0 || ',', ',' || id || ',') > 0 order by parentId, id",
                                             If(ids Is Nothing, "", CStr(ids))).Rows
            mItems.Add(New ESDept With {.Id = CStr(r("id")), .Name = CStr(r("name")), .superId = CStr(r("parentId"))})
        Next
    End Sub

    Public Function Count() As Integer
        Return mItems.Count
    End Function

    Public Function Item(ByVal i As Integer) As ESDept
        Return mItems(i - 1)
    End Function
End Class

Partial Public Class ESDeptsClass
    Inherits ESDepts
End Class

Partial Public Class ESRole
    Public Property Id As String
    Public Property Name As String
End Class

''' <summary>Roles, 1-based.</summary>
Partial Public Class ESRoles
    Private mItems As New List(Of ESRole)

    Public Sub conn(ByVal m_state As CESType_ConnState)
    End Sub

    ''' <summary>The roles in the id list.</summary>
    Public Sub GetAllInRoles(ByVal ids As Object, ByVal p2 As Object, ByVal b3 As Boolean)
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from roles where @p0 = '' or instr(',' || @p0 || ',', ',' || id || ',') > 0 order by id",
                                             If(ids Is Nothing, "", CStr(ids))).Rows
            mItems.Add(New ESRole With {.Id = CStr(r("id")), .Name = CStr(r("name"))})
        Next
    End Sub

    Public Function Count() As Integer
        Return mItems.Count
    End Function

    Public Function Item(ByVal i As Integer) As ESRole
        Return mItems(i - 1)
    End Function
End Class

Partial Public Class ESRolesClass
    Inherits ESRoles
End Class
