' Stand-in for ESCore's record manager (ESM): new, open and save a record. A record being edited
' lives in the session's local database (one table T<table id> a template table: kk, rowNo and a
' column F<field id> a field); saving copies it to the server store's caseData.
Imports ESCommon
Imports Mono.Data.Sqlite

Partial Public Class ESM
    Private Overloads Function Fail(ByVal desc As String) As Boolean
        Return Fail(201, desc)
    End Function

    Private Function LocalQuery(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
        Using cmd As SqliteCommand = mConn.NewCommand(sql)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
            Next
            Dim t As New DataTable
            Using rd As SqliteDataReader = cmd.ExecuteReader()
                t.Load(rd)
            End Using
            Return t
        End Using
    End Function

    Private Sub LocalExec(ByVal sql As String, ByVal ParamArray args() As Object)
        Using cmd As SqliteCommand = mConn.NewCommand(sql)
            For i As Integer = 0 To args.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Makes the local tables of every template: T&lt;id&gt; (kk, rowNo, F&lt;field&gt;...) and Rt_FillProp.</summary>
    Public Sub CreateLocalTabs()
        mConn.Execute("create table if not exists Rt_FillProp (rtId text primary key, flds text)")
        For Each tb As DataRow In Store.Query("select id, rtId from xlTables").Rows
            Dim tn As String = "T" & tb("id")
            mConn.Execute("create table if not exists " & tn & " (kk text, rowNo integer)")
            Dim have As New List(Of String)
            For Each c As DataRow In LocalQuery("pragma table_info(" & tn & ")").Rows
                have.Add(CStr(c("name")).ToUpper())
            Next
            For Each f As DataRow In Store.Query("select id from xlFields where tId = @p0", tb("id")).Rows
                If Not have.Contains("F" & f("id")) Then mConn.Execute("alter table " & tn & " add column F" & f("id") & " text")
            Next
        Next
        For Each t As DataRow In Store.Query("select rtId from tmps").Rows
            Dim l As New List(Of String)
            For Each f As DataRow In Store.Query("select f.id, f.fillProp from xlFields f join xlTables t on t.id = f.tId where t.rtId = @p0 and f.fillProp <> '' order by f.id", t("rtId")).Rows
                l.Add(f("id") & ":" & f("fillProp"))
            Next
            LocalExec("insert or replace into Rt_FillProp (rtId, flds) values (@p0, @p1)", t("rtId"), String.Join(",", l))
        Next
    End Sub

    ''' <summary>Writes one value of a record into its local table, adding the row when missing.</summary>
    Private Sub SetLocal(ByVal tId As Object, ByVal kk As String, ByVal rowNo As Integer, ByVal fldId As Object, ByVal v As String)
        Dim tn As String = "T" & tId
        If CLng(LocalQuery("select count(*) from " & tn & " where kk = @p0 and rowNo = @p1", kk, rowNo).Rows(0)(0)) = 0 Then
            LocalExec("insert into " & tn & " (kk, rowNo) values (@p0, @p1)", kk, rowNo)
        End If
        LocalExec("update " & tn & " set F" & fldId & " = @p0 where kk = @p1 and rowNo = @p2", v, kk, rowNo)
    End Sub

    ''' <summary>The drop-down items of the template's fields, for the record kk (local case_dd).</summary>
    Private Sub LoadOps(ByVal rtId As String, ByVal kk As String)
        LocalExec("delete from case_dd where kk = @p0", kk)
        For Each f As DataRow In Store.Query("select f.id, f.ops from xlFields f join xlTables t on t.id = f.tId where t.rtId = @p0 and f.ops <> ''", rtId).Rows
            For Each o As String In CStr(f("ops")).Split(","c)
                LocalExec("insert into case_dd (kk, rtfId, v) values (@p0, @p1, @p2)", kk, CStr(f("id")), o)
            Next
        Next
    End Sub

    Private Shared Function NextRcId() As String
        Return CStr(Store.Scalar("update counters set val = max(val, (select ifnull(max(cast(rcId as integer)), 0) from cases)) + 1 where name = 'rcId'; select val from counters where name = 'rcId'"))
    End Function

    ''' <summary>
    ''' Starts a new record of template rtId: gives it a record number and a key (kk), and fills the
    ''' fields that take the record's own properties (user, date); their ids go to sFieldsChanged.
    ''' A template with tasks gives the user a work item of its first task (listed once the record is saved).
    ''' </summary>
    Public Function CaseNew(ByVal rtId As String, ByRef s2 As String, ByRef rcId As String, ByRef wiId As String, ByRef piId As Object, ByRef wftId As Integer,
            ByRef wftName As String, ByRef kk As String, ByRef sFieldsLocked As String, ByRef sYears As String, ByRef sFieldsChanged As String,
            ByVal b12 As Boolean, ByVal p13 As Object, ByVal userId As Integer, ByRef logoutAfterCommit As Boolean) As Boolean
        If Store.Scalar("select count(*) from tmps where rtId = @p0", rtId) = 0 Then Return Fail("模板 " & rtId & " 不存在。")
        If userId = 0 Then userId = CInt(mState.userId)
        CreateLocalTabs()
        kk = Guid.NewGuid().ToString("N")
        rcId = NextRcId()
        wiId = ""
        wftId = 0
        wftName = ""
        Dim first As DataTable = Store.Query("select id, name from wfTasks where rtId = @p0 order by seq limit 1", rtId)
        If first.Rows.Count > 0 Then
            wftId = CInt(first.Rows(0)("id")) : wftName = CStr(first.Rows(0)("name"))
            wiId = NewWorkItem(rcId, CStr(userId), wftName, CStr(Store.Scalar("select name from tmps where rtId = @p0", rtId)), 2)
        End If
        For Each f As DataRow In Store.Query("select f.id, f.tId, f.fillProp from xlFields f join xlTables t on t.id = f.tId where t.rtId = @p0 and f.fillProp <> ''", rtId).Rows
            Dim v As String = ""
            Select Case CStr(f("fillProp"))
                Case "user" : v = CStr(Store.Scalar("select name from users where id = @p0", userId))
                Case "date" : v = Today.ToString("yyyy-MM-dd")
            End Select
            SetLocal(f("tId"), kk, 1, f("id"), v)
            sFieldsChanged = If(String.IsNullOrEmpty(sFieldsChanged), "", sFieldsChanged & ",") & f("id")
        Next
        LoadOps(rtId, kk)
        Return True
    End Function

    ''' <summary>
    ''' Opens record rcId (or the record of work item wiId) into the local tables under a new key kk.
    ''' Unless read-only, the record is checked out to this user (refused while another has it, or while
    ''' an administrator has locked it).
    ''' </summary>
    Public Function CaseOpen(ByRef rcId As String, ByVal wiId As String, ByVal isReadOnly As Boolean, ByRef s4 As String, ByRef rtId As String, ByRef s6 As String,
            ByRef b7 As Boolean, ByRef kk As String, ByRef wftId As Integer, ByRef wftName As String, ByRef piId As Object, ByRef sFieldsLocked As String,
            ByRef sYears As String, ByRef sFieldsChanged As String, ByRef wiIsTempSaved As Boolean, ByVal isFirst As Integer, ByRef logoutAfterCommit As Boolean,
            ByRef saveRetData As Boolean) As Boolean
        If String.IsNullOrEmpty(rcId) AndAlso wiId <> "" Then rcId = CStr(Store.Scalar("select rcId from workItems where wiId = @p0", wiId))
        Dim t As DataTable = Store.Query("select c.rtId, c.lockedBy, c.lockState, ifnull(u.name, '') as name from cases c left join users u on u.id = c.lockedBy where c.rcId = @p0", rcId)
        If t.Rows.Count = 0 Then Return Fail("记录 " & rcId & " 不存在。")
        rtId = CStr(t.Rows(0)("rtId"))
        Dim task As DataRow = If(wiId <> "", TaskOf(wiId), Nothing)
        If task IsNot Nothing Then wftId = CInt(task("id")) : wftName = CStr(task("name"))
        If Not isReadOnly Then
            If CInt(t.Rows(0)("lockState")) <> 0 Then Return Fail("记录 " & rcId & " 已被管理员锁定，不能修改。")
            If Not IsDBNull(t.Rows(0)("lockedBy")) AndAlso CStr(t.Rows(0)("lockedBy")) <> CStr(mState.userId) Then
                Return Fail("记录 " & rcId & " 正由 " & CStr(t.Rows(0)("name")) & " 编辑。")
            End If
            Store.Exec("update cases set lockedBy = @p0 where rcId = @p1", mState.userId, rcId)
        End If
        CreateLocalTabs()
        kk = Guid.NewGuid().ToString("N")
        For Each d As DataRow In Store.Query("select tId, rowNo, fldId, v from caseData where rcId = @p0 order by tId, rowNo", rcId).Rows
            SetLocal(d("tId"), kk, CInt(d("rowNo")), d("fldId"), CStr(d("v")))
        Next
        OpenFiles(rcId, kk)
        LoadOps(rtId, kk)
        Return True
    End Function

    ''' <summary>
    ''' Saves the record kk of the local tables as record rcId (a new number when empty): its values
    ''' replace the stored ones (refused while an administrator has locked the record), once the send-on
    ''' is checked. updId receives the record number when the record was saved before (a new record's
    ''' first save leaves it empty).
    ''' </summary>
    Public Function CaseSave(ByVal kk As String, ByVal rtId As String, ByVal rcId As String, ByVal isNew As Boolean, ByVal wiId As String, ByVal wftId As Integer,
            ByVal wftName As String, ByVal saveTempWi As Boolean, ByVal userId As Integer, ByVal nextWfts As String, Optional ByVal p11 As Object = Nothing,
            Optional ByRef result As String = "", Optional ByVal b13 As Boolean = False, Optional ByRef savePrompt As String = "",
            Optional ByRef updId As String = "", Optional ByVal p16 As Object = Nothing) As Boolean
        If userId = 0 Then userId = CInt(mState.userId)
        If String.IsNullOrEmpty(rcId) Then rcId = NextRcId()
        If CInt(If(Store.Scalar("select lockState from cases where rcId = @p0", rcId), 0)) <> 0 Then Return Fail("记录 " & rcId & " 已被管理员锁定，不能修改。")
        If Not CheckSendOn(wiId, nextWfts, saveTempWi) Then Return False
        Dim now As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Using cn As SqliteConnection = Store.Open(), tr As SqliteTransaction = cn.BeginTransaction()
            Dim run = Sub(sql As String, args() As Object)
                          Using cmd As SqliteCommand = cn.CreateCommand()
                              cmd.Transaction = tr
                              cmd.CommandText = sql
                              For i As Integer = 0 To args.Length - 1
                                  cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
                              Next
                              cmd.ExecuteNonQuery()
                          End Using
                      End Sub
            run("insert or ignore into cases (rcId, rtId, creBy, creDate) values (@p0, @p1, @p2, @p3)", {rcId, rtId, userId, now})
            run("update cases set updBy = @p0, updDate = @p1 where rcId = @p2", {userId, now, rcId})
            run("delete from caseData where rcId = @p0", {rcId})
            For Each tb As DataRow In Store.Query("select id from xlTables where rtId = @p0", rtId).Rows
                Dim rows As DataTable = LocalQuery("select * from T" & tb("id") & " where kk = @p0 order by rowNo", kk)
                For Each r As DataRow In rows.Rows
                    For Each col As DataColumn In rows.Columns
                        If col.ColumnName.StartsWith("F") AndAlso Not IsDBNull(r(col)) AndAlso CStr(r(col)) <> "" Then
                            run("insert into caseData (rcId, tId, rowNo, fldId, v) values (@p0, @p1, @p2, @p3, @p4)",
                                {rcId, tb("id"), r("rowNo"), CInt(col.ColumnName.Substring(1)), CStr(r(col))})
                        End If
                    Next
                Next
            Next
            SaveFiles(AddressOf run.Invoke, kk, rcId)
            tr.Commit()
        End Using
        If Not AdvanceWorkItem(wiId, rcId, nextWfts, saveTempWi) Then Return False
        If Not isNew Then updId = rcId
        result = rcId
        Return True
    End Function
End Class
