' Stand-in for ESSa10.ESUser: a user's kind, and the change of its password.
Imports ESCommon

''' <summary>The kind of a user; the built-in account that comes with the database is its administrator.</summary>
Public Enum CESEnum_UserType
    esUT_USER = 0
    esUT_DB_ADMIN = 1
End Enum

Partial Public Class ESUser
    Public ReadOnly Property uType() As CESEnum_UserType
        Get
            If mRow IsNot Nothing AndAlso CInt(mRow("builtIn")) <> 0 Then Return CESEnum_UserType.esUT_DB_ADMIN
            Return CESEnum_UserType.esUT_USER
        End Get
    End Property

    ''' <summary>Sets a new password when the old one is right; the server then stops asking for a change.</summary>
    Public Function ChgPwd(ByVal oldPwd As String, ByVal newPwd As String, ByVal login As Object) As Boolean
        If CStr(If(Store.Scalar("select pwd from users where login = @p0", CStr(login)), "")) <> ESAgent.HashPwd(oldPwd) Then
            Return Fail(103, "原密码不正确。")
        End If
        Store.Exec("update users set pwd = @p0, mustChgPwd = 0 where login = @p1", ESAgent.HashPwd(newPwd), CStr(login))
        Return True
    End Function
End Class
