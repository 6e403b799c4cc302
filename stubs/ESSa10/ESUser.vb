' Stand-in for ESSa10.ESUser: one user's settings kept by the server stand-in.
Imports ESCommon

''' <summary>Which finished work items a user's lists show: all, none, or those of the last WiDateNum units.</summary>
Public Structure CESType_UserOption
    Public ShowDoneWi As Integer
    Public WiDateUnit As Integer
    Public WiDateNum As Integer
End Structure

Partial Public Class ESUser
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    ''' <summary>The list options of a user (0: the signed-in user).</summary>
    Public Function GetOption(ByVal userId As Short) As CESType_UserOption
        Dim o As New CESType_UserOption
        Dim t As DataTable = Store.Query("select showDoneWi, wiDateUnit, wiDateNum, dftWin, dftRtId from users where id = @p0", If(userId = 0, CInt(mState.userId), userId))
        If t.Rows.Count > 0 Then
            o.ShowDoneWi = CInt(t.Rows(0)(0))
            o.WiDateUnit = CInt(t.Rows(0)(1))
            o.WiDateNum = CInt(t.Rows(0)(2))
            o.DftWin = CInt(t.Rows(0)(3))
            o.DftRtId = CStr(t.Rows(0)(4))
        End If
        Return o
    End Function

    ''' <summary>The XML of the list columns a user chose ("" when none).</summary>
    Public Function GetShowField(ByVal userId As Integer) As String
        Return CStr(If(Store.Scalar("select showFields from users where id = @p0", userId), ""))
    End Function
End Class

Partial Public Class ESUserClass
    Inherits ESUser
End Class
