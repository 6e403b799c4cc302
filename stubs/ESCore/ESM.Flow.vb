' Stand-in for ESCore's record manager (ESM) and templates (ESTmp): what saving a record does to its
' work items (the next tasks and their users, sending a work item back), on the server stand-in's
' store. A template's tasks run in the order of wfTasks.seq.
Imports System.Security
Imports ESCommon

Partial Public Structure CESType_TmpProp
    Public PromptNext As Boolean
    Public PopWinOnSave As Boolean
End Structure

Partial Public Class ESTmp
    Private Sub ReadSaveProps()
        If mRow Is Nothing Then Return
        mProp.PromptNext = CInt(mRow("promptNext")) <> 0
        mProp.PopWinOnSave = CInt(mRow("popWinOnSave")) <> 0
    End Sub
End Class

Partial Public Class ESM
    ''' <summary>The task of a work item: its wfTasks row found by the template and the item's task name.</summary>
    Private Shared Function TaskOf(ByVal wiId As String) As DataRow
        Dim t As DataTable = Store.Query("select t.* from workItems w join cases c on c.rcId = w.rcId join wfTasks t on t.rtId = c.rtId and t.name = w.tName where w.wiId = @p0", wiId)
        If t.Rows.Count = 0 Then Return Nothing
        Return t.Rows(0)
    End Function

    ''' <summary>A waiting work item; isFirst 2 marks a record's first step.</summary>
    Private Shared Function NewWorkItem(ByVal rcId As String, ByVal userId As String, ByVal tName As String, ByVal desc As String, Optional ByVal isFirst As Integer = 0) As String
        Dim n As Integer = CInt(Store.Scalar("select ifnull(max(cast(substr(wiId, 3) as integer)), 0) + 1 from workItems where wiId like 'WI%'"))
        Dim wiId As String = "WI" & n.ToString("0000")
        Store.Exec("insert into workItems (wiId, rcId, userId, state, tName, wiDesc, creDate, isFirst) values (@p0, @p1, @p2, 0, @p3, @p4, @p5, @p6)",
                   wiId, rcId, userId, tName, desc, Now.ToString("yyyy-MM-dd HH:mm:ss"), isFirst)
        Return wiId
    End Function

    ''' <summary>
    ''' The tasks that follow task wftId of template rtId: &lt;Tasks&gt;&lt;Task Id Name ExceptCom Roles Depts AssignedUsers/&gt;;
    ''' empty when the task is the last one.
    ''' </summary>
    Public Function CheckNextWfts(ByVal kk As String, ByVal rtId As String, ByVal rcId As String, ByVal piId As Object, ByVal wftId As Integer, ByRef xml As String) As Boolean
        xml = ""
        Dim seq As Object = Store.Scalar("select seq from wfTasks where id = @p0", wftId)
        If seq Is Nothing OrElse IsDBNull(seq) Then Return True
        Dim t As DataTable = Store.Query("select * from wfTasks where rtId = @p0 and seq > @p1 order by seq limit 1", rtId, seq)
        If t.Rows.Count = 0 Then Return True
        Dim r As DataRow = t.Rows(0)
        Dim users As New List(Of String)
        For Each u As DataRow In Store.Query("select distinct u.id from users u left join userRoles ur on ur.userId = u.id where " &
                                             "(@p0 <> '' and instr(',' || @p0 || ',', ',' || ur.roleId || ',') > 0) or (@p1 <> '' and instr(',' || @p1 || ',', ',' || u.deptId || ',') > 0) order by u.id",
                                             r("roles"), r("depts")).Rows
            users.Add(CStr(u("id")))
        Next
        xml = "<Tasks><Task Id=""" & r("id") & """ Name=""" & SecurityElement.Escape(CStr(r("name"))) & """ ExceptCom=""" & r("exceptCom") &
              """ Roles=""" & SecurityElement.Escape(CStr(r("roles"))) & """ Depts=""" & SecurityElement.Escape(CStr(r("depts"))) &
              """ AssignedUsers=""" & String.Join(",", users) & """/></Tasks>"
        Return True
    End Function

    ''' <summary>
    ''' Before a save: each next task "tId-user,user|..." of the send-on must be a task and name its users.
    ''' A draft (saveTempWi) or a record without a work item sends nothing on.
    ''' </summary>
    Private Function CheckSendOn(ByVal wiId As String, ByVal nextWfts As String, ByVal saveTempWi As Boolean) As Boolean
        If String.IsNullOrEmpty(wiId) OrElse saveTempWi Then Return True
        For Each t As Object() In SendOnTasks(nextWfts)
            If t(1) Is Nothing Then Return Fail("流程节点 " & t(0) & " 不存在。")
            If t(2) = "" Then Return Fail("请为流程节点 " & CStr(t(1)) & " 选择处理人。")
        Next
        Return True
    End Function

    ''' <summary>The next tasks of a send-on "tId-user,user|...": each task's id, name (Nothing when there is no such task) and users.</summary>
    Private Shared Iterator Function SendOnTasks(ByVal nextWfts As String) As IEnumerable(Of Object())
        For Each part As String In Split(If(nextWfts, ""), "|")
            Dim i As Integer = part.IndexOf("-"c)
            If i >= 0 Then Yield {part.Substring(0, i), Store.Scalar("select name from wfTasks where id = @p0", part.Substring(0, i)), part.Substring(i + 1).Trim()}
        Next
    End Function

    ''' <summary>
    ''' After a save (its send-on checked first by CheckSendOn): the work item wiId is done and each next
    ''' task "tId-user,user|..." gets a work item a user. A draft (saveTempWi) leaves the work item as it is.
    ''' </summary>
    Private Function AdvanceWorkItem(ByVal wiId As String, ByVal rcId As String, ByVal nextWfts As String, ByVal saveTempWi As Boolean) As Boolean
        If String.IsNullOrEmpty(wiId) OrElse saveTempWi Then Return True
        Dim desc As String = CStr(If(Store.Scalar("select wiDesc from workItems where wiId = @p0", wiId), ""))
        For Each t As Object() In SendOnTasks(nextWfts)
            For Each u As String In CStr(t(2)).Split(","c)
                NewWorkItem(rcId, u.Trim(), CStr(t(1)), desc)
            Next
        Next
        Store.Exec("update workItems set state = 2, lockedBy = null, comDate = @p1 where wiId = @p0", wiId, Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Store.Exec("update cases set lockedBy = null where rcId = @p0", rcId)
        Return True
    End Function

    ''' <summary>
    ''' Sends work item wiId back: it is done, and the user who did the task before it gets a new work
    ''' item of that task. With bSaveRetData the record's values are saved first.
    ''' </summary>
    Public Function BackWorkItem(ByVal wiId As String, ByRef wiNo As String, ByVal rcId As String, ByVal rtId As String, ByVal kk As String,
            ByVal bSaveRetData As Boolean, ByVal p7 As Object) As Boolean
        Dim task As DataRow = TaskOf(wiId)
        If task Is Nothing Then Return Fail("工作项 " & wiId & " 不存在。")
        Dim prev As DataTable = Store.Query("select w.userId, w.tName, w.wiDesc from workItems w join wfTasks t on t.rtId = @p2 and t.name = w.tName " &
                                            "where w.rcId = @p0 and w.state = 2 and t.seq < @p1 order by t.seq desc, w.comDate desc limit 1", rcId, task("seq"), rtId)
        If prev.Rows.Count = 0 Then Return Fail("工作项 " & wiId & " 已是第一步，不能退回。")
        If bSaveRetData AndAlso Not CaseSave(kk, rtId, rcId, False, "", 0, "", True, 0, "") Then Return False
        wiNo = NewWorkItem(rcId, CStr(prev.Rows(0)("userId")), CStr(prev.Rows(0)("tName")), CStr(prev.Rows(0)("wiDesc")))
        Store.Exec("update workItems set state = 2, lockedBy = null, comDate = @p1 where wiId = @p0", wiId, Now.ToString("yyyy-MM-dd HH:mm:ss"))
        Store.Exec("update cases set lockedBy = null where rcId = @p0", rcId)
        Return True
    End Function
End Class
