' Stand-in for ESCore's record list members: records (ESRepCase: one record, its admin lock), deleting
' a record or its process, withdrawing a work item (ESM), and the links from a field to a record of
' another template (ESxlField link settings, ESM.GetLinkCaseRcId), on the server stand-in's store.
Imports ESCommon

''' <summary>How a link opens its record: read-only, for editing, or (2 and above) a new record that takes the values.</summary>
Public Enum Enum_LinkEdit
    esLink_OpenReadonly = 0
    esLink_OpenForEdit = 1
    esLink_OpenRcForEditWithSubsNotAuthrize = 2
End Enum

Public Enum Enum_TmpAcl
    esAcl_Write = 2
End Enum

Partial Public Structure CESType_TmpProp
    Public WebFillable As Boolean
End Structure

Partial Public Class ESxlField
    ''' <summary>name=field id pairs, comma separated, that the link hands on.</summary>
    Public ReadOnly Property linkPara() As String
        Get
            Return CStr(mRow("linkPara"))
        End Get
    End Property

    Public ReadOnly Property linkRtId() As String
        Get
            Return CStr(mRow("linkRtId"))
        End Get
    End Property

    Public ReadOnly Property linkUrl() As String
        Get
            Return CStr(mRow("linkUrl"))
        End Get
    End Property

    Public ReadOnly Property linkEditMode() As Integer
        Get
            Return CInt(mRow("linkEditMode"))
        End Get
    End Property
End Class

Partial Public Class ESRepCase
    Private mCase As DataRow

    Private Function NoCase(ByVal rcId As String) As Boolean
        Return Fail(301, "记录 " & rcId & " 不存在。")
    End Function

    ''' <summary>Reads a record; its date and user read empty when there is none.</summary>
    Public Function GetOne(ByVal rcId As String) As Boolean
        mCase = Nothing
        Dim t As DataTable = Store.Query("select c.*, ifnull(u.name, '') as fillUser from cases c left join users u on u.id = c.creBy where c.rcId = @p0", rcId)
        If t.Rows.Count = 0 Then Return NoCase(rcId)
        mCase = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property rtId() As String
        Get
            Return CStr(mCase("rtId"))
        End Get
    End Property

    Public ReadOnly Property fillDate() As Date
        Get
            If mCase Is Nothing Then Return Nothing
            Return CDate(mCase("creDate"))
        End Get
    End Property

    Public ReadOnly Property FillUser() As String
        Get
            If mCase Is Nothing Then Return ""
            Return CStr(mCase("fillUser"))
        End Get
    End Property

    ''' <summary>Locks a record against changes (state 1) or opens it again (0); -1 turns it over.</summary>
    Public Function openLock(ByVal rcId As String, ByVal state As Integer) As Boolean
        If Store.Exec("update cases set lockState = case when @p1 < 0 then 1 - lockState else @p1 end where rcId = @p0", rcId, state) = 0 Then Return NoCase(rcId)
        Return True
    End Function
End Class

Partial Public Class ESM
    ''' <summary>Deletes record rcId of template rtId with its values and work items.</summary>
    Public Function CaseDelete(ByVal rcId As String, ByVal rtId As String, ByVal p3 As Object) As Boolean
        If Store.Exec("delete from cases where rcId = @p0 and rtId = @p1", rcId, rtId) = 0 Then Return Fail("记录 " & rcId & " 不存在。")
        Store.Exec("delete from caseData where rcId = @p0", rcId)
        Store.Exec("delete from workItems where rcId = @p0", rcId)
        Return True
    End Function

    ''' <summary>
    ''' Withdraws the user's finished work item: the items made after it go, and it waits again.
    ''' Refused once one of those items has been taken or done.
    ''' </summary>
    Public Function Undo(ByVal wiId As String, ByRef procInst As ESProcInst, ByRef dba As _IDBAccessor, ByVal b4 As Boolean, ByRef errWiMsg As String, ByVal b6 As Boolean) As Boolean
        Dim w As DataRow = WorkItem(wiId)
        If w Is Nothing Then Return Fail(201, "工作项 " & wiId & " 不存在。")
        If CStr(w("userId")) <> mState.userId OrElse CInt(w("state")) <> 2 Then Return Fail(204, "工作项 " & wiId & " 不能撤回。")
        Const later As String = " from workItems where rcId = @p0 and wiId <> @p1 and ifnull(creDate, '') >= ifnull(@p2, '')"
        Dim taken As DataTable = Store.Query("select wiId" & later & " and (state > 0 or state1 = 1)", w("rcId"), wiId, w("comDate"))
        If taken.Rows.Count > 0 Then
            errWiMsg = CStr(taken.Rows(0)(0))
            Return False
        End If
        Store.Exec("delete" & later, w("rcId"), wiId, w("comDate"))
        Store.Exec("update workItems set state = 0, state1 = 0, comDate = null where wiId = @p0", wiId)
        Return True
    End Function

    ''' <summary>Deletes the process of a work item's record: all its work items (the record stays).</summary>
    Public Function DeleteProc(ByVal wiId As String, ByVal p2 As Object, ByVal p3 As Object) As Boolean
        Dim w As DataRow = WorkItem(wiId)
        If w Is Nothing Then Return Fail(201, "工作项 " & wiId & " 不存在。")
        Store.Exec("delete from workItems where rcId = @p0", w("rcId"))
        Return True
    End Function

    ''' <summary>Whether a user has the right acl (write: update) on records of a template (ESTmpAci.OfUser).</summary>
    Public Function GetTmpAcl_withUser(ByVal rtId As String, ByVal userId As Integer, ByVal acl As Enum_TmpAcl) As Boolean
        Return acl = Enum_TmpAcl.esAcl_Write AndAlso ESTmpAci.OfUser(rtId, userId).u
    End Function

    ''' <summary>
    ''' The record of template linkRtId that a link opens: the first made whose fields, named as arrV row 0,
    ''' hold the values of row 2 for the parameters flagged in row 3 (0 .. lastCol). rcId stays empty
    ''' when none matches or no parameter is a key. Row 5 receives the key of each named field there
    ''' ("F" and its id), under which a new record takes the handed-on values.
    ''' </summary>
    Public Function GetLinkCaseRcId(ByVal linkVal As String, ByVal arrV As Object(,), ByVal lastCol As Integer, ByVal linkRtId As String,
            ByRef rcId As String, ByRef openReadonly As Boolean, ByVal linkEditMode As Integer) As Boolean
        If CInt(Store.Scalar("select count(*) from tmps where rtId = @p0", linkRtId)) = 0 Then Return Fail("模板 " & linkRtId & " 不存在。")
        Dim sql As String = "select c.rcId from cases c where c.rtId = @p0"
        Dim args As New List(Of Object) From {linkRtId}
        For j As Integer = 0 To lastCol
            arrV(5, j) = "F" & CStr(Store.Scalar("select f.id from xlFields f join xlTables t on t.id = f.tId where t.rtId = @p0 and f.name = @p1", linkRtId, CStr(arrV(0, j))))
            If CStr(arrV(3, j)) <> "1" Then Continue For
            sql &= " and exists (select 1 from caseData d join xlFields f on f.id = d.fldId join xlTables t on t.id = f.tId" &
                   " where d.rcId = c.rcId and t.rtId = @p0 and f.name = @p" & args.Count & " and d.v = @p" & (args.Count + 1) & ")"
            args.Add(CStr(arrV(0, j)))
            args.Add(CStr(arrV(2, j)))
        Next
        Dim t2 As DataTable = Store.Query(sql & " order by c.creDate, c.rcId limit 1", args.ToArray())
        rcId = If(t2.Rows.Count = 0 OrElse args.Count = 1, "", CStr(t2.Rows(0)(0)))
        openReadonly = False
        Return True
    End Function
End Class
