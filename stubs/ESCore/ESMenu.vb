' Stand-in for ESCore's ESMenu: the templates a user works with and the work-item groups of the
' navigation tree, read from the server stand-in's store.
Imports ESCommon

''' <summary>A menu entry. Work-item groups: Id "rtId/tableId-menu", menu 0 waiting, 2 done.</summary>
Public Structure CESType_ESMenuItem
    Public Id As String
    Public Name As String
    Public menuPath As String
    Public menu As Integer
    Public hasGrp As Integer
    Public itmType As String
End Structure

Partial Public Class ESMenu
    Inherits ESCommon.ESObject

    Private mState As CESType_ConnState
    Private mItems As New List(Of CESType_ESMenuItem)

    Public Sub conn(ByVal state As CESType_ConnState)
        mState = state
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    ''' <summary>The item at a 1-based index; an empty item when there is none.</summary>
    Public Function item(ByVal index As Integer) As CESType_ESMenuItem
        If index < 1 OrElse index > mItems.Count Then Return New CESType_ESMenuItem
        Return mItems(index - 1)
    End Function

    ''' <summary>The folders of a template class, top first, joined by commas.</summary>
    Private Shared Function ClassPath(ByVal classId As Object) As String
        Dim path As String = ""
        Dim t As DataTable = Store.Query("select name, parentId from tmpClasses where id = @p0", classId)
        While t.Rows.Count > 0
            path = CStr(t.Rows(0)("name")) & If(path = "", "", "," & path)
            t = Store.Query("select name, parentId from tmpClasses where id = @p0", t.Rows(0)("parentId"))
        End While
        Return path
    End Function

    ''' <summary>1 when the template has grouping fields (the tree's group nodes).</summary>
    Private Shared Function HasGrp(ByVal rtId As Object) As Integer
        Return If(CInt(Store.Scalar("select count(*) from xlFields where grp > 0 and tId in (select id from xlTables where rtId = @p0)", rtId)) > 0, 1, 0)
    End Function

    ''' <summary>
    ''' The templates the user has rights on (ESTmpAci.OfUser), itmType by those rights: TRWC or TW
    ''' with the create right (TW without read or write), else TRW (write) or TR (read); then the
    ''' saved query views, itmType V. For his deputy replacerId (0 for none), only the templates given him.
    ''' </summary>
    Public Function GetAll(ByVal userId As Integer, ByVal replacerId As Integer, ByVal b3 As Boolean, ByVal p4 As Object) As Boolean
        mItems.Clear()
        For Each r As DataRow In Store.Query("select c.rtId, c.name, c.classId from tmps c where " & ESWorkItems.GivenToDeputy("@p0", "@p1") &
                                             " order by c.classId, c.name", userId, replacerId).Rows
            Dim a As ESTmpAci = ESTmpAci.OfUser(CStr(r("rtId")), userId)
            If Not (a.r OrElse a.u OrElse a.c) Then Continue For
            Dim flag As String = If(a.c, If(a.r OrElse a.u, "TRWC", "TW"), If(a.u, "TRW", "TR"))
            mItems.Add(New CESType_ESMenuItem With {.Id = CStr(r("rtId")), .Name = CStr(r("name")), .menuPath = ClassPath(r("classId")), .itmType = flag, .hasGrp = HasGrp(r("rtId"))})
        Next
        For Each q As DataRow In Store.Query("select id, name, grpCols from qrys order by id").Rows
            mItems.Add(New CESType_ESMenuItem With {.Id = CStr(q("id")), .Name = CStr(q("name")), .menuPath = "", .itmType = "V", .hasGrp = If(CStr(q("grpCols")) = "", 0, 1)})
        Next
        Return True
    End Function

    ''' <summary>
    ''' The user's work items grouped by template: one entry for those waiting, one for those done.
    ''' filter: "no" leaves the done ones out, "from,to" keeps those done in that time. tid (a table id,
    ''' 0 for all) keeps its template's; agentId (the deputy working for userId, 0 for none) keeps the
    ''' templates userId has given that deputy (sphere 1: all, else tmpIds).
    ''' </summary>
    Public Function GetWiTree(ByVal userId As Integer, ByVal state As CESEnum_wiState, ByVal p3 As Object, ByVal agentId As Object,
            ByVal tid As Integer, Optional ByVal filter As String = "") As Boolean
        mItems.Clear()
        Dim f() As String = Split(If(filter, "") & ",", ",")
        For i As Integer = 0 To 1
            If IsDate(f(i)) Then f(i) = CDate(f(i)).ToString("yyyy-MM-dd HH:mm:ss")
        Next
        Dim t As DataTable = Store.Query("select c.rtId, t.name, t.classId, coalesce((select min(x.id) from xlTables x where x.rtId = c.rtId), 0) as tId," &
            " case when w.state = 2 then 2 when w.state = 1 then 1 else 0 end as menu from workItems w join cases c on c.rcId = w.rcId join tmps t on t.rtId = c.rtId" &
            " where w.userId = @p0 and (w.state = 1 and @p3 = 1 or @p3 <> 1 and (w.state = 0 or (w.state = 2 and @p1 <> 'no' and (@p1 = '' or w.comDate between @p1 and @p2))))" &
            " and (@p4 = 0 or c.rtId = (select x.rtId from xlTables x where x.id = @p4)) and " & ESWorkItems.GivenToDeputy("w.userId", "@p5") &
            " group by c.rtId, menu order by menu, t.name", userId, f(0), f(1), CInt(state), tid, CLng(If(agentId, 0)))
        For Each r As DataRow In t.Rows
            mItems.Add(New CESType_ESMenuItem With {.Id = r("rtId") & "/" & r("tId") & "-" & r("menu"), .Name = CStr(r("name")),
                       .menuPath = ClassPath(r("classId")), .menu = CInt(r("menu")), .hasGrp = HasGrp(r("rtId"))})
        Next
        Return True
    End Function
End Class

Partial Public Class ESMenuClass
    Inherits ESMenu
End Class
