' Stand-in for ESCore.ESM's message count: the server's messages to a user, from the store.
Partial Public Class ESM
    ''' <summary>The messages sent to userId after lastTime: their count, and their texts one a line in msgs.</summary>
    Public Function GetCurrentMsgNum(ByVal userId As Integer, ByVal lastTime As Date, ByRef msgs As String) As Integer
        Dim t As DataTable = ESCommon.Store.Query("select content from messages where userId = @p0 and sendTime > @p1 order by sendTime",
                                                  userId, lastTime.ToString("yyyy-MM-dd HH:mm:ss"))
        Dim l As New List(Of String)
        For Each r As DataRow In t.Rows
            l.Add(CStr(r(0)))
        Next
        msgs = String.Join(vbCrLf, l)
        Return l.Count
    End Function
End Class
