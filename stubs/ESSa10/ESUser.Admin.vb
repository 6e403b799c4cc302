' Stand-in for ESSa10's users as the administration pages use them: the user list (ESUsers, filtered
' by CESType_FilterUser), a listed user's fields, and an administrator's changes to users.
Imports ESCommon

Public Structure CESType_FilterUser
    Public deptId As Object
    Public withSubDept As Integer
    Public roleId As Object
    Public roleName As String
    ''' <summary>Those whose manager that user is.</summary>
    Public mgrId As Object
End Structure

Partial Public Class ESUser
    Friend mRow As DataRow
    Friend Const SelectSql As String = "select u.*, d.name as deptName, exists (select 1 from userRoles ur join roles r on r.id = ur.roleId " &
        "where ur.userId = u.id and r.name = 'Dept Admin') as isDeptAdmin from users u left join depts d on d.id = u.deptId"

    Public ReadOnly Property Id() As Integer
        Get
            Return CInt(mRow("id"))
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property

    Public ReadOnly Property login() As String
        Get
            Return CStr(mRow("login"))
        End Get
    End Property

    Public ReadOnly Property deptId() As Integer
        Get
            Return If(IsDBNull(mRow("deptId")), 0, CInt(mRow("deptId")))
        End Get
    End Property

    Public ReadOnly Property deptName() As String
        Get
            Return If(IsDBNull(mRow("deptName")), "", CStr(mRow("deptName")))
        End Get
    End Property

    Public ReadOnly Property BuiltIn() As Boolean
        Get
            Return CInt(mRow("builtIn")) <> 0
        End Get
    End Property

    Public ReadOnly Property Locked() As Boolean
        Get
            Return CInt(mRow("locked")) <> 0
        End Get
    End Property

    ''' <summary>A member of the role "Dept Admin" may be made a department's administrator.</summary>
    Public ReadOnly Property isDeptAdmin() As Boolean
        Get
            Return CInt(mRow("isDeptAdmin")) <> 0
        End Get
    End Property

    ''' <summary>
    ''' Deletes the users of a comma list, built-in ones aside, with their roles, departments, deputies
    ''' (both ways), grid style and template rights; done receives the ids deleted.
    ''' </summary>
    Public Function Delete_n(ByVal ids As String, ByRef done As String) As Boolean
        Dim l As New List(Of String)
        For Each id As String In Split(ids, ",")
            If IsNumeric(id) AndAlso Store.Exec("delete from users where id = @p0 and builtIn = 0", CInt(id)) > 0 Then
                Store.Exec("delete from userRoles where userId = @p0", CInt(id))
                Store.Exec("delete from deptAdmins where userId = @p0", CInt(id))
                Store.Exec("delete from agents where clientId = @p0 or agentUserId = @p0", CInt(id))
                Store.Exec("delete from gridStyles where userId = @p0", CInt(id))
                Store.Exec("delete from tmpAcls where authType = 1 and userId = @p0", CInt(id))
                l.Add(id)
            End If
        Next
        done = String.Join(",", l)
        Return True
    End Function

    Public Function UnlockUser(ByVal userId As Integer) As Boolean
        Return Changed(Store.Exec("update users set locked = 0, pwdErrors = 0 where id = @p0", userId), userId)
    End Function

    ''' <summary>The user signs in with an empty password afterwards.</summary>
    Public Function ClearPwd(ByVal userId As Integer) As Boolean
        Return Changed(Store.Exec("update users set pwd = @p0 where id = @p1", ESAgent.HashPwd(""), userId), userId)
    End Function

    Private Function Changed(ByVal rows As Integer, ByVal userId As Integer) As Boolean
        If rows > 0 Then Return True
        Return Fail(201, "用户 " & userId & " 不存在。")
    End Function
End Class

''' <summary>Users, 1-based.</summary>
Partial Public Class ESUsers
    Inherits ESCommon.ESList(Of ESUser)

    Private mState As CESType_ConnState
    Private mFilter As CESType_FilterUser

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Public Sub setFilter(ByVal filter As CESType_FilterUser)
        mFilter = filter
    End Sub

    Private Function Load(ByVal where As String, ByVal ParamArray args() As Object) As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query("select * from (" & ESUser.SelectSql & ") where " & where & " order by id", args).Rows
            mItems.Add(New ESUser With {.mRow = r})
        Next
        Return True
    End Function

    ''' <summary>The users the filter lets through: of a department (and its sub-departments), of a role.</summary>
    Public Function GetAll() As Boolean
        Dim where As String = "1 = 1"
        Dim args As New List(Of Object)
        If CStr(mFilter.deptId) <> "" Then
            args.Add(CInt(mFilter.deptId))
            If mFilter.withSubDept <> 0 Then
                where &= " and deptId in (with recursive sub(id) as (select @p" & args.Count - 1 & " union select d.id from depts d join sub on d.parentId = sub.id) select id from sub)"
            Else
                where &= " and deptId = @p" & args.Count - 1
            End If
        End If
        If CStr(mFilter.roleId) <> "" Then
            args.Add(CInt(mFilter.roleId))
            where &= " and id in (select userId from userRoles where roleId = @p" & args.Count - 1 & ")"
        End If
        If mFilter.mgrId IsNot Nothing AndAlso CStr(mFilter.mgrId) <> "" Then
            args.Add(CInt(mFilter.mgrId))
            where &= " and mgrId = @p" & args.Count - 1
        End If
        If mFilter.roleName <> "" Then
            args.Add(mFilter.roleName)
            where &= " and id in (select ur.userId from userRoles ur join roles r on r.id = ur.roleId where r.name = @p" & args.Count - 1 & ")"
        End If
        Return Load(where, args.ToArray())
    End Function

    ''' <summary>The users of a comma list of ids; all users for an empty list.</summary>
    Public Function GetAllInUsers(ByVal ids As String, ByVal p2 As Object) As Boolean
        If String.IsNullOrEmpty(ids) Then Return Load("1 = 1")
        Dim args As New List(Of Object)
        Dim marks As New List(Of String)
        For Each id As String In Split(ids, ",")
            If IsNumeric(id) Then
                marks.Add("@p" & args.Count)
                args.Add(CInt(id))
            End If
        Next
        marks.Add("null")
        Return Load("id in (" & String.Join(",", marks) & ")", args.ToArray())
    End Function

    Public Function GetAllInRole(ByVal roleId As Integer, ByVal p2 As String) As Boolean
        Return Load("id in (select userId from userRoles where roleId = @p0)", roleId)
    End Function

    ''' <summary>The users who may design templates.</summary>
    Public Function GetAllDesigner(ByVal userId As Object, ByVal p2 As Integer, ByVal p3 As Integer) As Boolean
        Return Load("isDesigner <> 0")
    End Function
End Class

Partial Public Class ESUsersClass
    Inherits ESUsers
End Class
