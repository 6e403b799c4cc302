' Stand-in for ESCore's template rights, kept by the server stand-in: a template's access list
' (ESTmp.GetAcl / Acl / SetAcl, ESTmpAcl) of entries (ESTmpAci) that give a role or a user rights.
Imports System.Linq
Imports ESCommon

Public Enum CESEnum_AuthType
    estypAT_Role = 2
End Enum

''' <summary>One entry: authType 1 gives a user the rights, otherwise a role (within DeptIds when DeptScope is 1).</summary>
Partial Public Class ESTmpAci
    Public authId As Integer
    Public authType As Integer
    Public RoleId As Integer
    Public roleName As String = ""
    Public userId As Integer
    Public userName As String = ""
    Public DeptIds As String = ""
    Public DeptNames As String = ""
    Public DeptScope As Integer
    Public c, u, d, r, prt, saveLocal, export As Boolean
    Public readScope As Integer
    Public partInProc, fillBySub, fillBySuper, SelfUpd As Boolean
    Public fldsEditable As String = ""
    Public fldsHidden As String = ""
    Public byFlds As String = ""
    Public expSpec As String = ""
    Public expDesc As String = ""

    Friend Shared ReadOnly Cols() As String = {"authType", "roleId", "roleName", "userId", "userName", "deptIds", "deptNames", "deptScope",
        "c", "u", "d", "r", "prt", "saveLocal", "export", "readScope", "partInProc", "fillBySub", "fillBySuper", "selfUpd",
        "fldsEditable", "fldsHidden", "byFlds", "expSpec", "expDesc"}

    Friend Function Values() As Object()
        Dim b As Func(Of Boolean, Integer) = Function(x) If(x, 1, 0)
        Return New Object() {authType, RoleId, roleName, userId, userName, DeptIds, DeptNames, DeptScope, b(c), b(u), b(d), b(r), b(prt),
            b(saveLocal), b(export), readScope, b(partInProc), b(fillBySub), b(fillBySuper), b(SelfUpd), fldsEditable, fldsHidden, byFlds, expSpec, expDesc}
    End Function

    Friend Shared Function FromRow(ByVal x As DataRow) As ESTmpAci
        Dim a As New ESTmpAci With {.authId = CInt(x("authId")), .authType = CInt(x("authType")), .RoleId = CInt(x("roleId")),
            .roleName = CStr(x("roleName")), .userId = CInt(x("userId")), .userName = CStr(x("userName")), .DeptIds = CStr(x("deptIds")),
            .DeptNames = CStr(x("deptNames")), .DeptScope = CInt(x("deptScope")), .readScope = CInt(x("readScope")),
            .fldsEditable = CStr(x("fldsEditable")), .fldsHidden = CStr(x("fldsHidden")), .byFlds = CStr(x("byFlds")),
            .expSpec = CStr(x("expSpec")), .expDesc = CStr(x("expDesc"))}
        a.c = CInt(x("c")) <> 0 : a.u = CInt(x("u")) <> 0 : a.d = CInt(x("d")) <> 0 : a.r = CInt(x("r")) <> 0
        a.prt = CInt(x("prt")) <> 0 : a.saveLocal = CInt(x("saveLocal")) <> 0 : a.export = CInt(x("export")) <> 0
        a.partInProc = CInt(x("partInProc")) <> 0 : a.fillBySub = CInt(x("fillBySub")) <> 0
        a.fillBySuper = CInt(x("fillBySuper")) <> 0 : a.SelfUpd = CInt(x("selfUpd")) <> 0
        Return a
    End Function

    ''' <summary>
    ''' The rights of user userId on template rtId: those of his own entries and of his roles' entries,
    ''' each within its departments (DeptScope 1: the user's department is one of DeptIds), joined.
    ''' </summary>
    Friend Shared Function OfUser(ByVal rtId As String, ByVal userId As Integer) As ESTmpAci
        Dim x As DataRow = Store.Query("select ifnull(max(a.c), 0) as c, ifnull(max(a.u), 0) as u, ifnull(max(a.d), 0) as d, ifnull(max(a.r), 0) as r," &
            " ifnull(max(a.prt), 0) as prt, ifnull(max(a.export), 0) as export from tmpAcls a join users s on s.id = @p1 where a.rtId = @p0" &
            " and (a.authType = 1 and a.userId = s.id or a.authType <> 1 and a.roleId in (select roleId from userRoles where userId = s.id))" &
            " and (a.deptScope = 0 or instr(',' || a.deptIds || ',', ',' || s.deptId || ',') > 0)", rtId, userId).Rows(0)
        Return New ESTmpAci With {.c = CInt(x("c")) <> 0, .u = CInt(x("u")) <> 0, .d = CInt(x("d")) <> 0, .r = CInt(x("r")) <> 0,
            .prt = CInt(x("prt")) <> 0, .export = CInt(x("export")) <> 0}
    End Function
End Class

''' <summary>The entries of a template's access list, 1-based.</summary>
Partial Public Class ESTmpAcl
    Inherits ESCommon.ESList(Of ESTmpAci)

    Public Sub Add(ByVal aci As ESTmpAci)
        mItems.Add(aci)
    End Sub
End Class

Partial Public Class ESTmp
    Private mAcl As New ESTmpAcl

    Public Property Acl() As ESTmpAcl
        Get
            Return mAcl
        End Get
        Set(ByVal value As ESTmpAcl)
            mAcl = value
        End Set
    End Property

    Public Function GetAcl(ByVal rtId As Object, ByVal p2 As Object) As Boolean
        mAcl = New ESTmpAcl
        For Each x As DataRow In Store.Query("select * from tmpAcls where rtId = @p0 order by authId", CStr(rtId)).Rows
            mAcl.Add(ESTmpAci.FromRow(x))
        Next
        Return True
    End Function

    ''' <summary>Makes Acl the template's access list; entries keep their authId, new ones (0) get one.</summary>
    Public Function SetAcl(ByVal rtId As Object, ByVal p2 As Object) As Boolean
        Dim dba As New IDBAccessor
        Dim marks As String = String.Join(", ", Enumerable.Range(2, ESTmpAci.Cols.Length).Select(Function(i) "@p" & i))
        dba.Exec("delete from tmpAcls where rtId = @p0", CStr(rtId))
        For i As Integer = 1 To mAcl.Count
            Dim a As ESTmpAci = mAcl.item(i)
            Dim args As New List(Of Object) From {CStr(rtId), If(a.authId > 0, CObj(a.authId), Nothing)}
            args.AddRange(a.Values())
            dba.Exec("insert into tmpAcls (rtId, authId, " & String.Join(", ", ESTmpAci.Cols) & ") values (@p0, @p1, " & marks & ")", args.ToArray())
        Next
        dba.CommitTrans()
        Return True
    End Function
End Class
