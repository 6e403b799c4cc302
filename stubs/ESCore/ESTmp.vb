' Stand-in for ESCore's templates (ESTmp), records (ESRepCase) and work items (ESWorkItem),
' read from the server stand-in's store.
Imports ESCommon

Partial Public Class ESTmp
    Inherits ESCommon.ESObject

    Protected mState As CESType_ConnState
    Protected mRow As DataRow

    Public Sub conn(ByVal state As CESType_ConnState, Optional ByVal conn As dhRichClient3.cConnection = Nothing)
        mState = state
    End Sub

    ''' <summary>Finds a template by id (mode 1) or by name (mode 2).</summary>
    Public Function GetOne(ByVal key As String, ByVal mode As Integer) As Boolean
        Dim t As DataTable = Store.Query("select * from tmps where " & If(mode = 2, "name", "rtId") & " = @p0", key)
        If t.Rows.Count = 0 Then
            Return Fail(101, "模板 " & key & " 不存在。")
        End If
        mRow = t.Rows(0)
        mProp.WebFillable = CInt(mRow("webFillable")) <> 0
        Return True
    End Function

    Public ReadOnly Property rtId() As String
        Get
            Return CStr(mRow("rtId"))
        End Get
    End Property

    Public ReadOnly Property rtName() As String
        Get
            Return CStr(mRow("name"))
        End Get
    End Property
End Class

Partial Public Class ESTmpClass_2
    Inherits ESTmp
End Class

Partial Public Class ESRepCase
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState

    Public Sub connect(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    ''' <summary>
    ''' Checks that a record exists; rtId receives its template. repearable: a work item of its
    ''' process is still waiting (raiserName: who started it); desc: the record for the log;
    ''' marked: nobody else holds the record for editing.
    ''' </summary>
    Public Function checkState(ByVal rcId As String, Optional ByVal p2 As Object = Nothing, Optional ByRef rtId As String = "",
            Optional ByVal p4 As Object = Nothing, Optional ByRef repearable As Boolean = False, Optional ByRef raiserName As String = "",
            Optional ByRef desc As String = "", Optional ByVal userId As Integer = 0, Optional ByRef marked As Boolean = False) As Boolean
        Dim t As DataTable = Store.Query("select c.rtId, c.lockedBy, ifnull(u.name, '') as raiser, (select count(*) from workItems w where w.rcId = c.rcId and w.state < 2) as waiting from cases c left join users u on u.id = c.creBy where c.rcId = @p0", rcId)
        If t.Rows.Count = 0 Then
            mErrDesc = "记录 " & rcId & " 不存在。"
            Return False
        End If
        rtId = CStr(t.Rows(0)(0))
        repearable = CInt(t.Rows(0)("waiting")) > 0
        raiserName = CStr(t.Rows(0)("raiser"))
        desc = "记录 " & rcId
        marked = IsDBNull(t.Rows(0)("lockedBy")) OrElse userId = 0 OrElse CInt(t.Rows(0)("lockedBy")) = userId
        Return True
    End Function
End Class

Partial Public Class ESWorkItem
    Private mState As CESType_ConnState
    Private mRow As DataRow
    Private mErrDesc As String = ""

    Public Sub connect(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public Function GetOne(ByVal wiId As String, Optional ByVal p2 As Object = Nothing) As Boolean
        Dim t As DataTable = Store.Query("select w.*, c.rtId from workItems w join cases c on c.rcId = w.rcId where w.wiId = @p0", wiId)
        If t.Rows.Count = 0 Then
            mErrDesc = "工作项 " & wiId & " 不存在。"
            Return False
        End If
        mRow = t.Rows(0)
        Return True
    End Function

    Public ReadOnly Property rtId() As String
        Get
            Return CStr(mRow("rtId"))
        End Get
    End Property

    Public ReadOnly Property RcId() As String
        Get
            Return CStr(mRow("rcId"))
        End Get
    End Property

    Public ReadOnly Property errDescription() As String
        Get
            Return mErrDesc
        End Get
    End Property
End Class
