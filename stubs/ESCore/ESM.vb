' Stand-in for the server product's ESCore library: the record and work-item manager (ESM),
' working on the server stand-in's store.
Imports ESCommon

Partial Public Class ESM
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mConn As dhRichClient3.cConnection

    Public Sub connect(ByVal state As CESType_ConnState, Optional ByVal conn As dhRichClient3.cConnection = Nothing, Optional ByVal flag As Boolean = False)
        mState = state
        mConn = conn
    End Sub

    Public Sub AddLog(ByVal funcName As String, ByVal desc As String, ByVal app As CESEnum_AppNo, ByVal logType As CESEnum_LogType)
        Store.Exec("insert into logs (logTime, userId, sesId, funcName, descr, appNo, logType) values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                   Now.ToString("yyyy-MM-dd HH:mm:ss"), mState.userId, mState.sesId, funcName, desc, CInt(app), CInt(logType))
    End Sub

    ''' <summary>Ends a server session.</summary>
    Public Sub TerminateSession(ByVal sesId As Object)
        Store.Exec("delete from sessions where sesId = @p0", CStr(sesId))
    End Sub

    ''' <summary>Gives back the records and work items (comma lists) that this user has open for editing.</summary>
    Public Function CheckIn(ByVal rcIds As String, ByVal wiIds As String, Optional ByVal p3 As Object = Nothing, Optional ByVal b4 As Boolean = False) As Boolean
        For Each id As String In Split(rcIds, ",")
            If id <> "" Then Store.Exec("update cases set lockedBy = null where rcId = @p0 and lockedBy = @p1", id, mState.userId)
        Next
        For Each id As String In Split(wiIds, ",")
            If id <> "" Then Store.Exec("update workItems set lockedBy = null where wiId = @p0 and lockedBy = @p1", id, mState.userId)
        Next
        Return True
    End Function
End Class

Partial Public Class ESMClass
    Inherits ESM
End Class

''' <summary>Automatic numbers handed out to open records.</summary>
Partial Public Class ESStdAutoId
    Private mState As CESType_ConnState

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>Frees the numbers a session holds for a record or work item that was not saved.</summary>
    Public Sub FreeOrdered(ByVal rcId As String, ByVal wiId As String, ByVal sesId As Object, ByVal p4 As Object)
        Store.Exec("delete from autoIdOrders where sesId = @p0 and (rcId = @p1 or wiId = @p2)", CStr(sesId), rcId, wiId)
    End Sub
End Class

''' <summary>Deputies: who may work on whose behalf.</summary>
Partial Public Class ESAgentSet
    Private mState As CESType_ConnState

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>
    ''' The users that have made userId their deputy for the present time (the period that
    ''' ESSessions.OnBehalf applies), as "id|name|state" joined by commas.
    ''' </summary>
    Public Function GetClients(ByVal userId As Integer, ByRef agentUsers As String) As Boolean
        Dim t As DataTable = Store.Query("select u.id, u.name, a.state from agents a join users u on u.id = a.clientId where a.agentUserId = @p0" &
            " and coalesce(a.beginTime, '') <= @p1 and (coalesce(a.dueTime, '') = '' or a.dueTime >= @p1) order by u.id", userId, Date.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Dim l As New List(Of String)
        For Each r As DataRow In t.Rows
            l.Add(r("id") & "|" & r("name") & "|" & r("state"))
        Next
        agentUsers = String.Join(",", l)
        Return True
    End Function
End Class
