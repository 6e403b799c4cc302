' Stand-in for ESSa10's users (ESUser, ESUsers), their roles (ESUserRoles), working on another
' user's behalf (ESSessions) and self-registration (ESHome), on the server stand-in's store.
Imports ESCommon

Public Enum CESEnum_RoleType
    IdsaRole = 1
End Enum

Public Enum CESEnum_SysType
    Workflow = 1
End Enum

''' <summary>DftWin: the window opened at sign-in (4: a new record of template DftRtId).</summary>
Partial Public Structure CESType_UserOption
    Public DftWin As Integer
    Public DftRtId As String
End Structure

Public Structure CESType_UserRole
    Public roleId As Integer
End Structure

Partial Public Class ESUser
    ''' <summary>Finds a user by id (mode 1) or by login name.</summary>
    Public Function GetOne(ByVal mode As Integer, ByVal key As Object, Optional ByVal p3 As Object = Nothing, Optional ByVal b4 As Boolean = False,
            Optional ByVal b5 As Boolean = False, Optional ByVal b6 As Boolean = False, Optional ByVal b7 As Boolean = False) As Boolean
        Dim t As DataTable = Store.Query("select * from (" & SelectSql & ") where " & If(mode = 1, "id", "login") & " = @p0", key)
        If t.Rows.Count = 0 Then
            Return Fail(301, "用户 " & CStr(key) & " 不存在。")
        End If
        mRow = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property isAdministrator() As Boolean
        Get
            Return CInt(mRow("isAdmin")) <> 0
        End Get
    End Property

    Public ReadOnly Property isDesigner() As Boolean
        Get
            Return isAdministrator
        End Get
    End Property

    Public ReadOnly Property isNoticeAdmin() As Boolean
        Get
            Return isAdministrator
        End Get
    End Property

    Public ReadOnly Property isProcAdmin() As Boolean
        Get
            Return isAdministrator
        End Get
    End Property

    ''' <summary>The user may not name deputies.</summary>
    Public ReadOnly Property noAgent() As Boolean
        Get
            Return CInt(mRow("noAgent")) <> 0
        End Get
    End Property
End Class


''' <summary>The roles of a user, 1-based.</summary>
Partial Public Class ESUserRoles
    Inherits ESCommon.ESList(Of CESType_UserRole)

    Private mState As CESType_ConnState

    Public Sub Connect(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Public Function getUserRoles(ByVal roleType As CESEnum_RoleType, ByVal userId As Integer, ByVal sysType As CESEnum_SysType, ByVal p4 As Object) As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query("select roleId from userRoles where userId = @p0 order by roleId", userId).Rows
            mItems.Add(New CESType_UserRole With {.roleId = CInt(r(0))})
        Next
        Return True
    End Function
End Class

''' <summary>Server sessions: a deputy's session may work on behalf of a user who named that deputy.</summary>
Partial Public Class ESSessions
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    ''' <summary>Lets session sesId work as user uid, when uid has named the session's user as an active deputy.</summary>
    Public Function OnBehalf(ByVal sesId As Object, ByVal uid As Integer) As Boolean
        Dim now As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        If CInt(Store.Scalar("select count(*) from sessions s join agents a on a.agentUserId = s.userId where s.sesId = @p0 and a.clientId = @p1" &
                             " and a.state <> 1 and coalesce(a.beginTime, '') <= @p2 and (coalesce(a.dueTime, '') = '' or a.dueTime >= @p2)",
                             CStr(sesId), uid, now)) = 0 Then
            Return Fail(311, "您不是该用户的代理人，不能代理其工作。")
        End If
        Store.Exec("update sessions set onBehalfOf = @p1 where sesId = @p0", CStr(sesId), uid)
        Return True
    End Function
End Class

Partial Public Class ESHome
    Public ReadOnly Property RegPrompt() As String
        Get
            Return CStr(Value("RegPrompt"))
        End Get
    End Property

    ''' <summary>Keeps a request to become a user, for the administrator to accept; a login already in use is refused.</summary>
    Public Function RegUser(ByVal isOuter As Boolean, ByVal name As String, ByVal login As String, ByVal pwd As String, ByVal company As String,
            ByVal address As String, ByVal zip As String, ByVal tel As String, ByVal dept As String, ByVal mobile As String,
            ByVal email As String, ByVal attribute As String) As Boolean
        If CInt(Store.Scalar("select (select count(*) from users where login = @p0) + (select count(*) from userReqs where login = @p0)", login)) > 0 Then
            mErrDesc = "登录名 " & login & " 已被使用。"
            Return False
        End If
        Store.Exec("insert into userReqs (isOuter, name, login, pwd, company, address, zip, tel, dept, mobile, email, attribute, reqTime)" &
                   " values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)", If(isOuter, 1, 0), name, login,
                   ESAgent.HashPwd(pwd), company, address, zip, tel, dept, mobile, email, attribute, Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Return True
    End Function
End Class
