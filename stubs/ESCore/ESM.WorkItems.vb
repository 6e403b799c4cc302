' Stand-in for ESCore's ESM: what the to-do lists do with a work item (open, commit, give back,
' delete, lock), on the server stand-in's store.
Imports ESCommon

Partial Public Class ESM
    Private Function WorkItem(ByVal wiId As String) As DataRow
        Dim t As DataTable = Store.Query("select * from workItems where wiId = @p0", wiId)
        If t.Rows.Count = 0 Then Return Nothing
        Return t.Rows(0)
    End Function

    ''' <summary>
    ''' Marks the user's work item as opened (taken). marked: it was taken already; done: another
    ''' session has handled it already or holds it, so it opens read-only.
    ''' </summary>
    Public Function MarkOpen(ByVal rcId As String, ByVal wiId As String, ByRef marked As Boolean, ByRef done As Boolean, ByVal flag As Boolean) As Boolean
        Dim w As DataRow = WorkItem(wiId)
        If w Is Nothing OrElse CStr(w("rcId")) <> rcId Then Return Fail(201, "工作项 " & wiId & " 不存在。")
        If CStr(w("userId")) <> mState.userId Then Return Fail(202, "工作项 " & wiId & " 不是您的工作。")
        marked = CInt(w("state1")) = CESEnum_wiState1.wi_appoint
        done = CInt(w("state")) = 2 OrElse Not (IsDBNull(w("lockedBy")) OrElse CStr(w("lockedBy")) = mState.userId)
        If Not done Then Store.Exec("update workItems set state1 = 1, openTime = coalesce(openTime, @p1) where wiId = @p0", wiId, Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Return True
    End Function

    ''' <summary>Finishes a work item.</summary>
    Public Function CommitWorkItem(ByVal oper As CESType_Operator, ByVal rcId As String, ByVal s3 As String, ByVal s4 As String, ByVal wiId As String,
            Optional ByVal p6 As Object = Nothing, Optional ByVal b7 As Boolean = False, Optional ByVal b8 As Boolean = False,
            Optional ByVal s9 As String = "", Optional ByVal b10 As Boolean = False, Optional ByVal p11 As Object = Nothing,
            Optional ByVal p12 As Object = Nothing) As Boolean
        If Store.Exec("update workItems set state = 2, lockedBy = null, comDate = coalesce(comDate, @p2) where wiId = @p0 and rcId = @p1",
                      wiId, rcId, Now.ToString("yyyy-MM-dd HH:mm:ss")) = 0 Then Return Fail(201, "工作项 " & wiId & " 不存在。")
        Return True
    End Function

    ''' <summary>Deletes a work item; a record whose first step it was goes with it.</summary>
    Public Function RepearWorkItem(ByVal wiId As String, ByVal flag As Boolean, Optional ByVal s3 As String = "") As Boolean
        Dim w As DataRow = WorkItem(wiId)
        If w Is Nothing Then Return Fail(201, "工作项 " & wiId & " 不存在。")
        Store.Exec("delete from workItems where wiId = @p0", wiId)
        If CInt(w("isFirst")) = 2 Then
            Store.Exec("delete from workItems where rcId = @p0", w("rcId"))
            Store.Exec("delete from cases where rcId = @p0", w("rcId"))
        End If
        Return True
    End Function

    ''' <summary>Gives back a work item the user had taken, for the next opening.</summary>
    Public Function ReleaseWorkItem(ByVal wiId As String) As Boolean
        If Store.Exec("update workItems set state1 = 0, openTime = null, lockedBy = null where wiId = @p0 and userId = @p1 and state < 2",
                      wiId, mState.userId) = 0 Then Return Fail(201, "工作项 " & wiId & " 不存在。")
        Return True
    End Function

    ''' <summary>Locks records and work items (comma lists) for this user; none is locked when one is held by another.</summary>
    Public Function CheckOut(ByVal rcIds As String, ByVal wiIds As String) As Boolean
        For Each id As String In Split(rcIds, ",")
            If CInt(Store.Scalar("select count(*) from cases where rcId = @p0 and lockedBy <> @p1", id, mState.userId)) > 0 Then Return Fail(203, "记录 " & id & " 正被他人处理。")
        Next
        For Each id As String In Split(wiIds, ",")
            If CInt(Store.Scalar("select count(*) from workItems where wiId = @p0 and lockedBy <> @p1", id, mState.userId)) > 0 Then Return Fail(203, "工作项 " & id & " 正被他人处理。")
        Next
        For Each id As String In Split(rcIds, ",")
            Store.Exec("update cases set lockedBy = @p1 where rcId = @p0", id, mState.userId)
        Next
        For Each id As String In Split(wiIds, ",")
            Store.Exec("update workItems set lockedBy = @p1 where wiId = @p0", id, mState.userId)
        Next
        Return True
    End Function
End Class

Partial Public Class ESxlTables
    ''' <summary>A data condition for GetData: the record fields keep the names the condition gives them.</summary>
    Public Function ReplaceFilterFlds(ByVal cond As String, ByVal b2 As Boolean) As String
        Return cond
    End Function
End Class
