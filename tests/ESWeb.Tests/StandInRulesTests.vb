Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The server stand-in's rules as the pages rely on them: group filters, batch handling, template rights,
''' the menu, department administrators, deputies and locks, over HTTP as a user runs them.
''' </summary>
<Collection("site")>
Public Class StandInRulesTests
    ''' <summary>
    ''' The fixture is shared by every class in the "site" collection, and rows written through
    ''' SiteFixture.Store are seen by later tests, so tests that change seed rows put them back in
    ''' Finally blocks.
    ''' </summary>
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    ''' <summary>
    ''' Builds the query tail that a tree's group node carries: field id and value both end in _$
    ''' and are escaped with Uri.EscapeDataString, so the department text travels inside the query
    ''' string.
    ''' </summary>
    Private Shared Function Grp(ByVal dept As String) As String
        Return "&fldId=" & Uri.EscapeDataString("部门_$") & "&fldV=" & Uri.EscapeDataString(dept & "_$")
    End Function

    ''' <summary>A row of sysTmpAuth's grid: a role (authType 2) or a user (1) with the rights c, u, d, r, prt, export ("1" each).</summary>
    Friend Shared Function AclRow(ByVal authType As Integer, ByVal id As Integer, ByVal name As String, ByVal rights As String) As String
        ' f(i) turns the i-th character of rights into "True" or "False"; rights needs at least
        ' six characters, or indexing it throws.
        Dim f As Func(Of Integer, String) = Function(i) CStr(rights(i) = "1"c)
        ' The row has 26 pipe-separated columns: the label (authType 2 gives the role label, any
        ' other value the user label), f(0) to f(4) after the fixed "True", a fixed "False", then
        ' f(5), and finally id and authType; for example, AclRow(2, 2, "销售", "010110") grants u, r
        ' and prt only.
        Return String.Join("|", {If(authType = 2, "角色", "用户"), name, "0", "", "", "True", f(0), f(1), f(2), f(3), f(4), "False", f(5), "0",
                                 "False", "False", "False", "", "", "", CStr(id), "False", "", "", "", CStr(authType)})
    End Function

    ''' <summary>The seed's rights on template 1.</summary>
    Friend Shared ReadOnly SeedRights() As String = {AclRow(2, 1, "财务", "111111"), AclRow(2, 2, "销售", "010110"), AclRow(1, 1, "系统管理员", "111111")}

    ''' <summary>
    ''' Posts the rows, joined by LF, in hidData with the linkSave button as the administrator, so
    ''' the grid is saved for template 1; tests that narrow rights call it again with SeedRights
    ''' afterwards.
    ''' </summary>
    Private Sub SetRights(ByVal ParamArray rows() As String)
        mSite.SignIn("admin", "admin").Submit("sys/sysTmpAuth.aspx?rtId=1&rtName=x", "linkSave", "hidData", String.Join(vbLf, rows))
    End Sub

    <Fact>
    Public Sub GroupNodesNarrowTheToDoListTheDoneListAndTheRecordList()
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        ' The group tail narrows lisi's waiting list to one department: the sales group keeps the
        ' sales item and leaves out the finance one, and the finance group brings it back.
        Dim sales As String = b.Get("main/todolist.aspx?tid1=1&repref=1" & Grp("销售部"))
        Assert.Contains("王五", sales)
        Assert.DoesNotContain("张三", sales)
        Assert.Contains("张三", b.Get("main/todolist.aspx?tid1=1&repref=1" & Grp("财务部")))
        Assert.Contains("wiId=WI0001", b.Get("Appfunc/havedone.aspx?tid=1&repref=1" & Grp("销售部")))
        Assert.DoesNotContain("wiId=WI0001", b.Get("Appfunc/havedone.aspx?tid=1&repref=1" & Grp("财务部")))
        Dim admin As Browser = mSite.SignIn("admin", "admin")
        ' dataQuery.aspx takes no parameters, so the group filter reaches it from the rcFrame
        ' request made just before in the same browser; with 财务部 the list holds RC0003 and not
        ' RC0001.
        admin.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRWC" & Grp("财务部"))
        Dim list As String = admin.Get("Appfunc/dataQuery.aspx")
        Assert.Contains(">RC0003</td>", list)
        Assert.DoesNotContain(">RC0001</td>", list)
    End Sub

    <Fact>
    Public Sub BatchChecksTheRequiredFieldsAndPassesTheItemsOn()
        ' Stores a case and a waiting item (state 0) for user 3 at task 部门审批; the batch below is
        ' run as lisi on that item.
        SiteFixture.Store("insert into cases (rcId, rtId, creBy, creDate) values ('RC0801', '1', 3, '2026-12-14 12:00:00');" &
              "insert into workItems (wiId, rcId, userId, state, tName, wiDesc, creDate) values ('W0801', 'RC0801', 3, 0, '部门审批', '批量的报销，请审批', '2026-12-14 12:00:00')")
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        ' swiIds and srcIds list the batch's items and their records, one of each here.
        Const url As String = "main/todoBatch.aspx?tid=1&rtid=1&swiIds=W0801&srcIds=RC0801"
        ' Only field 14 is filled, so both required fields, 报销人 and 日期, are named in the alert.
        Assert.Contains("alert('请输入[报销人,日期]中必填项的信息！')", b.Submit(url, "", "btnOk", "确定", "chk14", "on", "txt14", "x"))
        ' With 14 required and 1 not, 1 is not asked for.
        SiteFixture.Store("update xlFields set required = 1 - required where id in (1, 14)")
        ' The update is its own inverse (1 - required swaps 0 and 1), so the Finally runs the same
        ' statement to restore the seed even when the assertion fails.
        Try
            Assert.Contains("alert('请输入[日期]中必填项的信息！')", b.Submit(url, "", "btnOk", "确定", "chk14", "on", "txt14", "x"))
        Finally
            SiteFixture.Store("update xlFields set required = 1 - required where id in (1, 14)")
        End Try
        ' Filling fields 1 and 3 meets the check, and the page answers with the
        ' ReturnDeptsSet(true) script.
        Assert.Contains("ReturnDeptsSet(true)", b.Submit(url, "", "btnOk", "确定", "chk1", "on", "txt1", "李四", "chk3", "on", "txt3", "2026-12-14"))
        ' zhangsan does the next task, 财务审核.
        Assert.Contains("批量的报销，请审批", mSite.SignIn("zhangsan", "123456").Get("main/todolist.aspx"))
    End Sub

    <Fact>
    Public Sub TemplateRightsGiveTheMenuItsFlagsAndViews()
        ' Starts from the seed rights so that changes made by other tests do not matter.
        SetRights(SeedRights)
        Dim z As Browser = mSite.SignIn("zhangsan", "123456")
        Dim tree As String = z.Get("main/left_begin.aspx")
        ' The closing quote pins the flag to exactly TRWC, which the 财务 role's full rights
        ' (111111) give.
        Assert.Contains("rcFrame.aspx?repref=1&amp;flag=TRWC""", tree)
        Assert.Contains("Appfunc/view.aspx?repref=1&amp;name=", tree)
        ' rcHead reads the flag from the rcFrame request just before it, so the two requests must
        ' stay in this order.
        z.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRWC")
        Assert.Contains("id=""btnAdd""", z.Get("Appfunc/rcHead.aspx"))
        ' lisi (销售) may write but not start records.
        Dim l As Browser = mSite.SignIn("lisi", "123456")
        ' 销售 has no c (010110), so its flag loses the C and the header shows no add button.
        Assert.Contains("rcFrame.aspx?repref=1&amp;flag=TRW""", l.Get("main/left_begin.aspx"))
        l.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRW")
        Assert.DoesNotContain("id=""btnAdd""", l.Get("Appfunc/rcHead.aspx"))
    End Sub

    <Fact>
    Public Sub RightsTakenAwayInSysTmpAuthStopPrintExportAndWriting()
        ' flag=R opens RC0003 for reading; the page's toolbar settings show whether printing is
        ' allowed.
        Const record As String = "Appfunc/main.aspx?repref=1&rcId=RC0003&flag=R"
        ' 財务 keeps only r (000100), so it has no create, update, delete, print or export rights;
        ' the administrator's user row keeps all six.
        SetRights(AclRow(2, 1, "财务", "000100"), AclRow(1, 1, "系统管理员", "111111"))
        Try
            Dim z As Browser = mSite.SignIn("zhangsan", "123456")
            Assert.Equal("您没有导出此报表的权限。", z.Get("Appfunc/Export.aspx?t=1"))
            Assert.Contains("\""tbtn_print\"":\""disable\""", z.Get(record))
            ' Without c and u the menu flag shrinks to TR, and the list loaded under that flag
            ' shows no update- links.
            Assert.Contains("rcFrame.aspx?repref=1&amp;flag=TR""", z.Get("main/left_begin.aspx"))
            z.Get("Appfunc/rcFrame.aspx?repref=1&flag=TR")
            Assert.DoesNotContain("id=""update-", z.Get("Appfunc/dataQuery.aspx"))
        Finally
            ' Putting the seed back in Finally keeps the reduced rights from reaching other tests
            ' if an assertion fails.
            SetRights(SeedRights)
        End Try
        ' With the seed back, a new sign-in gets the export form (hidRtId), and the record page no
        ' longer carries any tbtn_print setting.
        Dim again As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Contains("id=""hidRtId""", again.Get("Appfunc/Export.aspx?t=1"))
        Assert.DoesNotContain("\""tbtn_print\""", again.Get(record))
    End Sub

    <Fact>
    Public Sub ADeputysTreeHoldsTheTemplatesHeIsGiven()
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        ' conid=2 picks client 2 for lisi, which is the agents row (clientId 2, agentUserId 3)
        ' changed below.
        b.Get("main/Frameset.aspx?conid=2")
        ' The trailing quote pins item to exactly tid1=1&repref=1, while menuItem matches any
        ' rcFrame link of template 1.
        Const item As String = "todolist.aspx?tid1=1&amp;repref=1""", menuItem As String = "rcFrame.aspx?repref=1&amp;"
        Assert.Contains(item, b.Get("main/left_begin.aspx"))
        Assert.Contains(menuItem, b.Get("main/left_begin.aspx"))
        ' sphere 0 with tmpIds '81' limits the deputy to template 81, so template 1's list link,
        ' menu entry and process-tree links disappear; the Finally restores the values under which
        ' they showed.
        SiteFixture.Store("update agents set sphere = 0, tmpIds = '81' where clientId = 2 and agentUserId = 3")
        Try
            Assert.DoesNotContain(item, b.Get("main/left_begin.aspx"))
            Assert.DoesNotContain(menuItem, b.Get("main/left_begin.aspx"))
            Assert.DoesNotContain("ProcStateTree.aspx?wiId=", b.Get("main/todolist.aspx"))
        Finally
            SiteFixture.Store("update agents set sphere = 1, tmpIds = '' where clientId = 2 and agentUserId = 3")
        End Try
        Assert.Equal("<TREENODES />", b.Get("requesturl/getTreeWI.aspx?t=notGrp&tid=99&url=x"))
    End Sub

    <Fact>
    Public Sub ADepartmentAdministratorKeepsToHisDepartment()
        SiteFixture.Store("insert into users (id, login, name, pwd, deptId) values (952, 'u952', '郑九', '8d969eef6ecad3c29a3a629280e686cf0c3f5d5a86aff3ca12020c923adc6c92', 1);" &
              "insert into userRoles values (952, 60); insert into deptAdmins values (3, 952)")
        Dim b As Browser = mSite.SignIn("u952", "123456")
        ' Only the btnOk input tag is examined, so a disabled attribute elsewhere on the page does
        ' not count; the administrator of department 3 may save it.
        Assert.DoesNotContain("disabled", Regex.Match(b.Get("sys/sysDept.aspx?deptId=3&deptName=x"), "<input[^>]*id=""btnOk""[^>]*>").Value)
        ' Although the picker is asked to start at department 1, it shows node T3 and not T1, so
        ' department 952's administrator stays inside his own department.
        Dim picker As String = b.Get("sys/selectUsers.aspx?rootDeptId=1")
        Assert.Contains("data-id=""T3""", picker)
        Assert.DoesNotContain("data-id=""T1""", picker)
    End Sub

    <Fact>
    Public Sub DeputiesKeepToTheirPeriodAndGoWithTheirUser()
        ' User 3's deputy row for client 60 covers November only, and 951's row has no end; 951
        ' also gets a grid style and a user right on template 1, which deleting the user has to
        ' remove.
        SiteFixture.Store("insert into users (id, login, name, pwd, deptId) values (951, 'u951', '钱十', 'x', 1);" &
              "insert into agents (clientId, agentUserId, sphere, beginTime, dueTime) values (60, 3, 1, '2026-11-01', '2026-11-30'), (60, 951, 1, '2026-12-01', null);" &
              "insert into gridStyles values (951, 'CInRowNum', '5'); insert into tmpAcls (rtId, authType, userId, userName, r) values ('1', 1, 951, '钱十', 1)")
        Dim page As String = mSite.SignIn("lisi", "123456").Get("main/selectReplacer.aspx")
        ' lisi is offered user 2 but not 赵六.
        Assert.Contains("<option value=""2"">张三</option>", page)
        Assert.DoesNotContain("赵六", page)
        ' Deletes 951 through the user grid (hidisDel 1); the agent page must then list no AG951
        ' and show no missing-user notice.
        mSite.SignIn("admin", "admin").Submit("sys/sysShowGrd.aspx?t=user&rootDeptId=1&rootDeptName=x", "btnDelete", "hidSelIds", "951", "hidisDel", "1")
        Dim agents As String = mSite.SignIn("sysadm", "admin").Get("sa/AgentSet.aspx")
        Assert.DoesNotContain("不存在", agents)
        Assert.DoesNotContain("id=""AG951""", agents)
        ' Store returns a count as Long, which is why the expected value is 0L.
        Assert.Equal(0L, SiteFixture.Store("select count(*) from gridStyles where userId = 951"))
        Assert.Equal(0L, SiteFixture.Store("select count(*) from tmpAcls where authType = 1 and userId = 951"))
    End Sub

    <Fact>
    Public Sub ARecordOfADeletedUserStaysInTheOthersLists()
        SiteFixture.Store("insert into users (id, login, name, pwd, deptId) values (953, 'u953', '孙九', 'x', 1);" &
              "insert into cases (rcId, rtId, creBy, creDate) values ('RC0953', '1', 953, '2026-12-14 10:00:00');" &
              "insert into workItems (wiId, rcId, userId, state, tName) values ('WI0953', 'RC0953', 2, 0, '财务审核'), ('WI0954', 'RC0953', 953, 2, '填报')")
        Try
            ' The user is deleted before zhangsan looks, so both of his lists must still show
            ' WI0953, and the process tree must still include the deleted user's WI0954.
            mSite.SignIn("admin", "admin").Submit("sys/sysShowGrd.aspx?t=user&rootDeptId=1&rootDeptName=x", "btnDelete", "hidSelIds", "953", "hidisDel", "1")
            Dim b As Browser = mSite.SignIn("zhangsan", "123456")
            Assert.Contains("WI0953", b.Get("main/todolist.aspx"))
            Assert.Contains("WI0953", b.Get("main/todolist.aspx?tid1=1&repref=1"))
            Assert.Contains("""wiId"":""WI0954""", b.Get("requesturl/procstatetree.aspx?wiId=WI0953"))
        Finally
            SiteFixture.Store("delete from workItems where rcId = 'RC0953'; delete from cases where rcId = 'RC0953'")
        End Try
    End Sub

    <Fact>
    Public Sub ALockedRecordIsNeitherOpenedForEditingNorSaved()
        SiteFixture.Store("insert into cases (rcId, rtId, creBy, creDate) values ('RC0901', '1', 1, '2026-12-14 10:00:00')")
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Const edit As String = "Appfunc/main.aspx?repref=1&rcId=RC0901&flag=TRWC&isReadOnly=0"
        ' The edit page is fetched before the lock so that its saveUrl can be replayed afterwards.
        Dim page As String = b.Get(edit)
        SiteFixture.Store("update cases set lockState = 1 where rcId = 'RC0901'")
        ' Both sides are compared URL-encoded and lower-cased, so the hex case of the escapes does
        ' not matter.
        Dim locked As String = WebUtility.UrlEncode("已被管理员锁定").ToLower()
        ' saveUrl is cut from the page script, its escapes are undone by Regex.Unescape and its
        ' leading ../ is dropped, so the save goes to the handler the page would call.
        Assert.Contains(locked, b.Get(Regex.Unescape(Regex.Match(page, "saveUrl = ""\.\./([^""]+)""").Groups(1).Value)).ToLower())
        Assert.Contains(locked, b.Get(edit).ToLower())
        ' The locked record still opens for reading, with the book set to read-only.
        Assert.Contains("ES.ActiveBook.readonly = true;", b.Get("Appfunc/main.aspx?repref=1&rcId=RC0901&flag=R"))
    End Sub

    <Fact>
    Public Sub ListsShowTheDetailRowsAndSortNumbersAsNumbers()
        Assert.Contains(">打印纸</td>", mSite.SignIn("lisi", "123456").Get("main/todolist.aspx?tid1=1&repref=1"))
        Dim b As Browser = mSite.SignIn("admin", "admin")
        b.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRWC" & Grp("销售部"))
        Dim list As String = b.Get("Appfunc/dataQuery.aspx")
        ' The postback target of the 合计 header link is cut from the HTML and posted back, which
        ' sorts the list by that column; 250 coming before 1600 shows a numeric order, because as
        ' text "1600" sorts before "250".
        Dim sorted As String = b.Submit("Appfunc/dataQuery.aspx", Regex.Match(list, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"" [^>]*>合计<").Groups(1).Value)
        Assert.InRange(sorted.IndexOf(">250</td>"), 0, sorted.IndexOf(">1600</td>"))
    End Sub
End Class
