' Stand-in for ESSa10.ESUser: one user looked up by id or login, and the change of its password.
Imports ESCommon

''' <summary>The kind of a user; the built-in account that comes with the database is its administrator.</summary>
Public Enum CESEnum_UserType
    esUT_USER = 0
    esUT_DB_ADMIN = 1
End Enum

Partial Public Class ESUser
    Private mUser As DataRow

    ''' <summary>Loads a user by id (key 1) or by login (key 3).</summary>
    Public Function GetOne(ByVal key As Integer, ByVal uid As Object, Optional ByVal p3 As Object = Nothing,
            Optional ByVal p4 As Boolean = False, Optional ByVal p5 As Boolean = False, Optional ByVal p6 As Boolean = False,
            Optional ByVal p7 As Boolean = False) As Boolean
        Dim t As DataTable = Store.Query("select u.*, d.name as deptName from users u left join depts d on d.id = u.deptId where " &
                                         If(key = 3, "u.login", "u.id") & " = @p0", uid)
        If t.Rows.Count = 0 Then
            mErrNumber = vbObjectError + 102
            mErrDesc = "用户 " & CStr(uid) & " 不存在。"
            Return False
        End If
        mUser = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property Name() As String
        Get
            Return CStr(mUser("name"))
        End Get
    End Property

    Public ReadOnly Property deptName() As String
        Get
            Return If(TypeOf mUser("deptName") Is DBNull, "", CStr(mUser("deptName")))
        End Get
    End Property

    Public ReadOnly Property uType() As CESEnum_UserType
        Get
            If mUser IsNot Nothing AndAlso CInt(mUser("builtIn")) <> 0 Then Return CESEnum_UserType.esUT_DB_ADMIN
            Return CESEnum_UserType.esUT_USER
        End Get
    End Property

    ''' <summary>Sets a new password when the old one is right; the server then stops asking for a change.</summary>
    Public Function ChgPwd(ByVal oldPwd As String, ByVal newPwd As String, ByVal login As Object) As Boolean
        If CStr(If(Store.Scalar("select pwd from users where login = @p0", CStr(login)), "")) <> ESAgent.HashPwd(oldPwd) Then
            mErrNumber = vbObjectError + 103
            mErrDesc = "原密码不正确。"
            Return False
        End If
        Store.Exec("update users set pwd = @p0, mustChgPwd = 0 where login = @p1", ESAgent.HashPwd(newPwd), CStr(login))
        Return True
    End Function
End Class
