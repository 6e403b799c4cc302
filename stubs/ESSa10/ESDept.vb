' Stand-in for ESSa10's departments (ESDept, ESDepts) and their administrators, kept by the server
' stand-in. A department is internal or outer (an outside unit) and may be an independent organisation.
Imports ESCommon

Public Enum ESDeptField
    esID = 1
    esName = 2
End Enum

Partial Public Class ESDept
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mId As Integer
    Public Name As String = ""
    Public no As String = ""
    Public superId As Integer
    Public IsOuter As Boolean
    Private mIsOrg As Boolean

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    Friend Sub Fill(ByVal r As DataRow)
        mId = CInt(r("id"))
        Name = CStr(r("name"))
        no = CStr(r("no"))
        superId = CInt(r("parentId"))
        IsOuter = CInt(r("isOuter")) <> 0
        mIsOrg = CInt(r("isOrg")) <> 0
    End Sub

    Public ReadOnly Property Id() As Integer
        Get
            Return mId
        End Get
    End Property

    Public Property isOrg() As Boolean
        Get
            Return mIsOrg
        End Get
        Set(ByVal value As Boolean)
            mIsOrg = value
        End Set
    End Property

    Public Function GetOne(ByVal field As ESDeptField, ByVal value As Object) As Boolean
        Dim t As DataTable = Store.Query("select * from depts where " & If(field = ESDeptField.esName, "name", "id") & " = @p0", value)
        If t.Rows.Count = 0 Then Return Fail(201, "部门 " & CStr(value) & " 不存在。")
        Fill(t.Rows(0))
        Return True
    End Function

    ''' <summary>Number and name are each used by one department only.</summary>
    Public Function checkUnique(ByRef err As String) As Boolean
        If CInt(Store.Scalar("select count(*) from depts where (no = @p0 or name = @p1) and id <> @p2", no, Name, mId)) = 0 Then Return True
        err = "部门编号或名称 " & no & " / " & Name & " 已存在。"
        Return False
    End Function

    Public Function Save(ByVal p As Object) As Boolean
        If mId = 0 Then
            Store.Exec("insert into depts (name, no, parentId, isOuter, isOrg) values (@p0, @p1, @p2, @p3, @p4)", Name, no, superId, If(IsOuter, 1, 0), If(mIsOrg, 1, 0))
            mId = CInt(Store.Scalar("select max(id) from depts"))
        Else
            Store.Exec("update depts set name = @p0, no = @p1, parentId = @p2, isOuter = @p3, isOrg = @p4 where id = @p5", Name, no, superId, If(IsOuter, 1, 0), If(mIsOrg, 1, 0), mId)
        End If
        Return True
    End Function

    ''' <summary>Deletes a department that has neither sub-departments nor users.</summary>
    Public Function Delete(ByVal id As String, ByVal p As Object) As Boolean
        If CInt(Store.Scalar("select count(*) from depts where parentId = @p0", id)) + CInt(Store.Scalar("select count(*) from users where deptId = @p0", id)) > 0 Then
            Return Fail(202, "部门 " & CStr(Store.Scalar("select name from depts where id = @p0", id)) & " 下还有部门或用户，不能删除。")
        End If
        Store.Exec("delete from deptAdmins where deptId = @p0", id)
        Store.Exec("delete from depts where id = @p0", id)
        Return True
    End Function

    ''' <summary>Deletes the departments of a comma list that can go; done receives their ids.</summary>
    Public Function Delete_n(ByVal ids As String, ByRef done As String) As Boolean
        Dim l As New List(Of String)
        For Each id As String In Split(ids, ",")
            If Delete(id, Nothing) Then l.Add(id)
        Next
        done = String.Join(",", l)
        mErrNumber = 0
        mErrDesc = ""
        Return True
    End Function

    ''' <summary>The administrators of a department, as a comma list of user ids.</summary>
    Public Function GetAdmin(ByVal deptId As Object) As String
        Dim l As New List(Of String)
        For Each r As DataRow In Store.Query("select userId from deptAdmins where deptId = @p0 order by userId", deptId).Rows
            l.Add(CStr(r(0)))
        Next
        Return String.Join(",", l)
    End Function

    Public Sub SetAdmin(ByVal ids As String, ByVal deptId As Object)
        Store.Exec("delete from deptAdmins where deptId = @p0", deptId)
        For Each id As String In Split(ids, ",")
            If IsNumeric(id) Then Store.Exec("insert into deptAdmins (deptId, userId) values (@p0, @p1)", deptId, CInt(id))
        Next
    End Sub
End Class

Partial Public Class ESDeptClass
    Inherits ESDept
End Class

''' <summary>Departments, 1-based, each after its superior.</summary>
Partial Public Class ESDepts
    Inherits ESCommon.ESList(Of ESDept)

    Private mState As CESType_ConnState

    Public Sub conn(ByVal m_state As CESType_ConnState)
        mState = m_state
    End Sub

    ''' <summary>
    ''' kind: 0 internal departments, 1 outer units, -1 both; rootDeptId: that department, as a top one
    ''' (superId 0, the trees of the callers start there), and those below it ("" all).
    ''' </summary>
    Public Function GetAll(ByVal kind As Integer, ByVal rootDeptId As String) As Boolean
        mItems.Clear()
        Dim t As DataTable = Store.Query("select * from depts where @p0 = -1 or isOuter = @p0 order by id", kind)
        Dim kids As New Dictionary(Of Integer, List(Of DataRow))
        For Each r As DataRow In t.Rows
            If Not kids.ContainsKey(CInt(r("parentId"))) Then kids(CInt(r("parentId"))) = New List(Of DataRow)
            kids(CInt(r("parentId"))).Add(r)
        Next
        For Each r As DataRow In t.Rows
            If If(rootDeptId, "") = "" AndAlso t.Select("id = " & CInt(r("parentId"))).Length = 0 OrElse CStr(r("id")) = rootDeptId Then AddTree(r, kids)
        Next
        If If(rootDeptId, "") <> "" AndAlso mItems.Count > 0 Then mItems(0).superId = 0
        Return True
    End Function

    Private Sub AddTree(ByVal r As DataRow, ByVal kids As Dictionary(Of Integer, List(Of DataRow)))
        Dim d As New ESDept
        d.Fill(r)
        mItems.Add(d)
        If kids.ContainsKey(d.Id) Then
            For Each k As DataRow In kids(d.Id)
                AddTree(k, kids)
            Next
        End If
    End Sub
End Class

Partial Public Class ESDeptsClass
    Inherits ESDepts
End Class
