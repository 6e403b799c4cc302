' Stand-in for the server product's ESSa10 library: sign-in (ESAgent) against the server
' stand-in's store. The edition reported at every sign-in is the lowest one, Standard.
Imports System.Security.Cryptography
Imports System.Text
Imports ESCommon

Partial Public Class ESAgent
    Private mErrDesc As String = ""

    Public ReadOnly Property errDescription() As String
        Get
            Return mErrDesc
        End Get
    End Property

    ''' <summary>A connection state that reaches the server but belongs to no session yet.</summary>
    Public Function getConnState(ByVal server As String, ByVal port As Integer, Optional ByVal p3 As Object = Nothing,
            Optional ByVal p4 As Object = Nothing, Optional ByVal db As String = "", Optional ByVal appNo As CESEnum_AppNo = CESEnum_AppNo.Excel) As CESType_ConnState
        Dim s As New CESType_ConnState
        s.server = server
        s.port = port
        s.db = db
        Return s
    End Function

    Public Shared Function HashPwd(ByVal pwd As String) As String
        Using sha As SHA256 = SHA256.Create()
            Dim b() As Byte = sha.ComputeHash(Encoding.UTF8.GetBytes(If(pwd, "")))
            Return BitConverter.ToString(b).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Checks the user and password and opens a server session. bChgPwd comes back True when the
    ''' user must change the password first; bOTP_Auth when the user signs in with one-time passwords.
    ''' </summary>
    Public Function login(ByVal sServer As String, ByVal port As Integer, ByVal DB As String, ByVal sUid As String, ByVal sPwd As String,
            ByRef connstate As CESType_ConnState, ByRef loginstate As CESType_LoginState, ByRef bChgPwd As Boolean,
            ByVal appNo As CESEnum_AppNo, ByVal version As String, ByVal iLogin As Integer, ByRef bOTP_Auth As Boolean,
            ByVal p13 As Object, ByVal sclientip As String, ByVal sclientnm As String, Optional ByVal nPwdErr As Integer = 0,
            Optional ByVal p17 As Boolean = False, Optional ByVal p18 As String = "", Optional ByVal p19 As Boolean = False) As Boolean
        mErrDesc = ""
        Dim t As DataTable = Store.Query("select * from users where login = @p0", sUid)
        If t.Rows.Count = 0 Then
            mErrDesc = "用户名或密码错误。"
            Return False
        End If
        Dim u As DataRow = t.Rows(0)
        If CInt(u("locked")) <> 0 Then
            mErrDesc = "该用户已被锁定，请与管理员联系。"
            Return False
        End If
        If CStr(u("pwd")) <> HashPwd(sPwd) Then
            Store.Exec("update users set pwdErrors = pwdErrors + 1 where id = @p0", u("id"))
            mErrDesc = "用户名或密码错误。"
            Return False
        End If
        Store.Exec("update users set pwdErrors = 0 where id = @p0", u("id"))

        connstate = getConnState(sServer, port, Nothing, Nothing, DB, appNo)
        connstate.userId = CStr(u("id"))
        connstate.userName = CStr(u("name"))
        connstate.sesId = Guid.NewGuid().ToString("N")
        Store.Exec("insert into sessions (sesId, userId, appNo, clientIp, clientName, startTime) values (@p0, @p1, @p2, @p3, @p4, @p5)",
                   connstate.sesId, u("id"), CInt(appNo), sclientip, sclientnm, Now.ToString("yyyy-MM-dd HH:mm:ss"))

        loginstate = New CESType_LoginState
        loginstate.userId = CInt(u("id"))
        loginstate.userLogin = CStr(u("login"))
        loginstate.userName = CStr(u("name"))
        loginstate.isAdmin = CInt(u("isAdmin")) <> 0
        ' A department administrator (deptAdmins) is in charge of his department (the first, if several).
        Dim charge As Object = Store.Scalar("select min(deptId) from deptAdmins where userId = @p0", u("id"))
        loginstate.isDeptAdmin = charge IsNot Nothing AndAlso Not IsDBNull(charge)
        loginstate.isDesigner = loginstate.isAdmin
        loginstate.isNoticeAdmin = loginstate.isAdmin
        loginstate.isProcessAdmin = loginstate.isAdmin
        loginstate.chargeDeptId = If(loginstate.isDeptAdmin, CStr(charge), "")
        loginstate.edition = CESEnum_Edition.Standard
        bChgPwd = CInt(u("mustChgPwd")) <> 0
        bOTP_Auth = CInt(u("useOtp")) <> 0
        Return True
    End Function
End Class

Partial Public Class ESAgentClass
    Inherits ESAgent
End Class
