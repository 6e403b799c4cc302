' Stand-in for ESSa10's roles (ESRole, ESRoles) and their members, kept by the server stand-in. A role
' may be limited to some departments and may have a superior role within a department scope
' (SuperDeptType 0 any, 1 the same, 2 the chosen department).
Imports ESCommon

Partial Public Class ESRole
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private ReadOnly mVals As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly Cols() As String = {"name", "descr", "restrictDept", "restrictDeptIds", "restrictDeptNames", "hasSuperRole",
        "superRoleId", "superRoleName", "superDeptType", "superDeptId", "creUid", "creUName", "updUid", "updUName"}

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Friend Sub Fill(ByVal r As DataRow)
        For Each c As DataColumn In r.Table.Columns
            mVals(c.ColumnName) = If(IsDBNull(r(c)), Nothing, r(c))
        Next
    End Sub

    Private Property V(ByVal name As String) As Object
        Get
            Dim o As Object = Nothing
            mVals.TryGetValue(name, o)
            Return o
        End Get
        Set(ByVal value As Object)
            mVals(name) = value
        End Set
    End Property

    ''' <summary>Finds a role by id (mode 1) or by name (mode 2).</summary>
    Public Function GetOne(ByVal mode As Integer, ByVal key As String, ByVal b As Boolean) As Boolean
        Dim t As DataTable = Store.Query("select * from roles where " & If(mode = 2, "name", "id") & " = @p0", key)
        If t.Rows.Count = 0 Then
            Return Fail(211, "角色 " & key & " 不存在。")
        End If
        Fill(t.Rows(0))
        Return True
    End Function

    Public ReadOnly Property Id() As Integer
        Get
            Return CInt(If(V("id"), 0))
        End Get
    End Property

    Public Property Name() As String
        Get
            Return CStr(V("name"))
        End Get
        Set(ByVal value As String)
            V("name") = value
        End Set
    End Property

    Public Property description() As String
        Get
            Return CStr(V("descr"))
        End Get
        Set(ByVal value As String)
            V("descr") = value
        End Set
    End Property

    Public ReadOnly Property BuiltIn() As Boolean
        Get
            Return CInt(If(V("builtIn"), 0)) <> 0
        End Get
    End Property

    Public ReadOnly Property CanAssign() As Boolean
        Get
            Return CInt(If(V("canAssign"), 1)) <> 0
        End Get
    End Property

    Public Property RestrictDept() As Integer
        Get
            Return CInt(If(V("restrictDept"), 0))
        End Get
        Set(ByVal value As Integer)
            V("restrictDept") = value
        End Set
    End Property

    Public Property restrictDeptIds() As String
        Get
            Return CStr(V("restrictDeptIds"))
        End Get
        Set(ByVal value As String)
            V("restrictDeptIds") = value
        End Set
    End Property

    Public WriteOnly Property RestrictDeptNames() As String
        Set(ByVal value As String)
            V("restrictDeptNames") = value
        End Set
    End Property

    Public Property HasSuperRole() As Boolean
        Get
            Return CInt(If(V("hasSuperRole"), 0)) <> 0
        End Get
        Set(ByVal value As Boolean)
            V("hasSuperRole") = If(value, 1, 0)
        End Set
    End Property

    Public Property SuperRoleId() As Integer
        Get
            Return CInt(If(V("superRoleId"), 0))
        End Get
        Set(ByVal value As Integer)
            V("superRoleId") = value
        End Set
    End Property

    Public WriteOnly Property SuperRoleName() As String
        Set(ByVal value As String)
            V("superRoleName") = value
        End Set
    End Property

    Public Property SuperDeptType() As Integer
        Get
            Return CInt(If(V("superDeptType"), 0))
        End Get
        Set(ByVal value As Integer)
            V("superDeptType") = value
        End Set
    End Property

    Public Property SuperDeptId() As Integer
        Get
            Return CInt(If(V("superDeptId"), 0))
        End Get
        Set(ByVal value As Integer)
            V("superDeptId") = value
        End Set
    End Property

    Public ReadOnly Property SuperDeptName() As String
        Get
            Return CStr(Store.Scalar("select name from depts where id = @p0", SuperDeptId))
        End Get
    End Property

    Public WriteOnly Property CreUid() As Object
        Set(ByVal value As Object)
            V("creUid") = value
        End Set
    End Property

    Public WriteOnly Property CreUName() As Object
        Set(ByVal value As Object)
            V("creUName") = value
        End Set
    End Property

    Public WriteOnly Property UpdUid() As Object
        Set(ByVal value As Object)
            V("updUid") = value
        End Set
    End Property

    Public WriteOnly Property UpdUName() As Object
        Set(ByVal value As Object)
            V("updUName") = value
        End Set
    End Property

    ''' <summary>A role name is used once.</summary>
    Public Function checkUnique(ByRef resp As String) As Boolean
        If CInt(Store.Scalar("select count(*) from roles where name = @p0 and id <> @p1", Name, Id)) = 0 Then Return True
        resp = "角色 " & Name & " 已存在。"
        Return False
    End Function

    ''' <summary>Adds or updates the role within the DBA's work; a new role gets its id here.</summary>
    Public Function Save(ByVal dba As IDBAccessor) As Boolean
        If Id = 0 Then
            V("id") = CInt(Store.Scalar("select coalesce(max(id), 0) + 1 from roles"))
            dba.Exec("insert into roles (id, name) values (@p0, @p1)", Id, Name)
        End If
        For Each c As String In Cols
            If mVals.ContainsKey(c) Then dba.Exec("update roles set " & c & " = @p0 where id = @p1", V(c), Id)
        Next
        Return True
    End Function

    ''' <summary>Makes the users of a comma list the role's members, within the DBA's work.</summary>
    Public Function SetUsers(ByVal dba As IDBAccessor, ByVal userIds As String) As Boolean
        dba.Exec("delete from userRoles where roleId = @p0", Id)
        For Each u As String In Split(userIds, ",")
            If IsNumeric(u) Then dba.Exec("insert or ignore into userRoles (userId, roleId) values (@p0, @p1)", CInt(u), Id)
        Next
        Return True
    End Function
End Class

Partial Public Class ESRoleClass
    Inherits ESRole
End Class

''' <summary>Roles, 1-based.</summary>
Partial Public Class ESRoles
    Inherits ESCommon.ESList(Of ESRole)

    Private mState As CESType_ConnState

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Private Function Load(ByVal sql As String, ByVal ParamArray args() As Object) As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query(sql, args).Rows
            Dim o As New ESRole
            o.Fill(r)
            mItems.Add(o)
        Next
        Return True
    End Function

    Public Function GetAll(ByVal b As Boolean) As Boolean
        Return Load("select * from roles order by id")
    End Function

    ''' <summary>The roles a user is a member of.</summary>
    Public Function GetAllofUser(ByVal userId As Short, ByVal b As Boolean) As Boolean
        Return Load("select * from roles where id in (select roleId from userRoles where userId = @p0) order by id", userId)
    End Function
End Class

Partial Public Class ESRolesClass
    Inherits ESRoles
End Class
