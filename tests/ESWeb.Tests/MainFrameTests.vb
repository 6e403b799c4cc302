Imports System.Linq
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The main frame, its menus, the to-do lists and working for another user, over HTTP as a user runs them.</summary>
<Collection("site")>
Public Class MainFrameTests
    ''' <summary>
    ''' This fixture is shared with AdminTests through the "site" collection. SiteFixture.Store
    ''' reads and writes the same store directly.
    ''' </summary>
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    <Fact>
    Public Sub FramesetShowsTheMenusOfTheUsersRole()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Contains("<title>欢迎您，[张三]</title>", b.Get("main/frameset.aspx"))
        Dim head As String = b.Get("main/head.aspx")
        Assert.Contains("left_me.aspx", head)
        ' A user without administration rights gets the personal menu in the head frame but no
        ' system menu link, and left_sys answers him with an empty page. Admin gets both.
        Assert.DoesNotContain("left_sys.aspx", head)
        Dim tree As String = b.Get("main/left_begin.aspx")
        Assert.Contains("href=""../main/todolist.aspx?tid1=1&amp;repref=1"" target=""main"">费用报销单 (财务报表)</a>", tree)
        Assert.Contains("href=""http://example.com?user=zhangsan"" target=""_blank"">公司网站</a>", tree)
        ' A link opened in a new window keeps an address with a comma whole.
        SiteFixture.Store("update outerLinks set url = 'example.com/a?x=1,2' where id = 1")
        ' Finally puts link 1's url back even when the assertion fails, because the store is
        ' shared with the other tests.
        Try
            ' The address already has a query, so user is joined with & (written &amp; in the
            ' page) and the comma stays unescaped. The plain address example.com got ?user=
            ' instead.
            Assert.Contains("href=""http://example.com/a?x=1,2&amp;user=zhangsan"" target=""_blank"">公司网站</a>", b.Get("main/left_begin.aspx"))
        Finally
            SiteFixture.Store("update outerLinks set url = 'example.com' where id = 1")
        End Try
        Assert.Contains("<a href=""../sa/chgpwd.aspx"" target=""main"">修改密码</a>", b.Get("main/left_me.aspx"))
        Assert.Contains("<option value=""1"">费用报销单</option>", b.Get("main/left_log.aspx"))
        Assert.Equal("", b.Get("main/left_sys.aspx"))
        Dim admin As Browser = mSite.SignIn("admin", "admin")
        Assert.Contains("left_sys.aspx", admin.Get("main/head.aspx"))
        Assert.Contains("<a href=""../sys/sysUsersSet.aspx"" target=""main"">用户管理</a>", admin.Get("main/left_sys.aspx"))
    End Sub

    <Fact>
    Public Sub TodoListShowsTheWaitingItemAndOpensItsRecord()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Contains("李四的差旅费报销，请审核", b.Get("main/todolist.aspx"))
        ' The control in the first data row opens the item. The answer carries the main.aspx
        ' address with the record and work item ids, and aepUrl points back to the to-do list.
        Dim r As String = b.Submit("main/todolist.aspx", "dbGrid1$ctl01$ctl01")
        Assert.Contains("Appfunc/main.aspx?repref=&rcId=RC0001&wiId=WI0002&aepUrl=../Main/todolist.aspx&tid1=0&isReadOnly=0", r)
        ' The opened item can be given back.
        Assert.Contains("放弃处理", b.Get("main/todolist.aspx"))
        ' The give-back control of the opened row answers with a VBScript MsgBox line naming the
        ' operation.
        Assert.Contains("MsgBox space(5) & ""执行[放弃处理]操作""", b.Submit("main/todolist.aspx", "dbGrid1$ctl01$ctl03"))
    End Sub

    <Fact>
    Public Sub TodoListSortsByAColumn()
        ' lisi's two waiting items are left alone by the other tests.
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        ' dbGrid1$ctl00 is the header row, and this control of it sorts the list.
        Dim page As String = b.Submit("main/todolist.aspx", "dbGrid1$ctl00$ctl09")
        ' InRange is inclusive, so the first text's position must lie between 0 and the second
        ' text's position. Both texts must therefore be found, since -1 fails either bound, and
        ' the first must come earlier.
        Assert.InRange(page.IndexOf("王五的办公用品报销，请审批"), 0, page.IndexOf("张三的培训费报销"))
    End Sub

    <Theory>
    <InlineData("main/todolist.aspx?tid1=1&repref=1")>
    <InlineData("Appfunc/Doing.aspx?tid1=1&repref=1")>
    Public Sub BatchHandsTheTickedItemsToTheBatchPage(ByVal list As String)
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' Whichever free item comes first: an item taken by another test leaves the template's list.
        Dim url As String = Regex.Match(b.Submit(list, "btnBatchDowi", "dbGrid1$ctl01$chkSel", "on"), "BatchDowiClick\('([^']*)'\)").Groups(1).Value
        Assert.Matches("todoBatch.aspx\?tid=1&rtid=1&swiIds=WI000\d&srcIds=RC000\d$", url)
        Dim target As New Uri(New Uri(mSite.BaseUrl & list), url)
        Assert.Equal("/main/todoBatch.aspx", target.AbsolutePath)
        ' The item stays checked out while the batch page is filled in, until Cancel.
        Dim wi As String = Regex.Match(url, "swiIds=(\w+)").Groups(1).Value
        ' PathAndQuery starts with a slash. Dropping it gives a site-relative path like the others
        ' given to the Browser.
        Dim batch As String = target.PathAndQuery.Substring(1)
        b.Get(batch)
        ' Loading the batch page locks the item to user 2, the signed-in user. Cancel then clears
        ' lockedBy to NULL, which is read back as DBNull.Value.
        Assert.Equal("2", CStr(SiteFixture.Store("select lockedBy from workItems where wiId = @p0", wi)))
        Assert.Contains("ReturnDeptsSet(false)", b.Submit(batch, "", "btnCancel", "取消"))
        Assert.Equal(DBNull.Value, SiteFixture.Store("select lockedBy from workItems where wiId = @p0", wi))
        Dim none As String = b.Submit(list, "btnBatchDowi")
        Assert.DoesNotContain("BatchDowiClick('", none)
        ' With no row ticked, the list gives no batch address and sends the user to the error
        ' page. The message is compared in the form HttpUtility.UrlEncode gives it.
        Assert.Contains("showError.aspx?errMessage=" & Web.HttpUtility.UrlEncode("没有可以处理的工作。"), none)
    End Sub

    <Fact>
    Public Sub BatchStopsWhenATickedItemIsHeldByAnother()
        ' Two cases of user 62, each with one work item, are added for this test only and deleted
        ' at its end.
        SiteFixture.Store("insert into cases (rcId, rtId, creBy, creDate) values ('RC0811', '1', 62, '2026-12-14 12:00:00'), ('RC0812', '1', 62, '2026-12-14 12:00:00');" &
              "insert into workItems (wiId, rcId, userId, state, tName) values ('W0811', 'RC0811', 62, 0, '部门审批'), ('W0812', 'RC0812', 62, 0, '部门审批')")
        Dim b As Browser = mSite.SignIn("wuba", "123456")
        Const list As String = "main/todolist.aspx?tid1=1&repref=1"
        ' Only the first of the two ticked rows is held by lisi.
        SiteFixture.Store("update workItems set lockedBy = 3 where wiId = @p0", Regex.Match(b.Get(list), "W081\d").Value)
        Assert.Contains(Web.HttpUtility.UrlEncode("所选工作中有已被他人处理的项目，不能批量处理。"),
                        b.Submit(list, "btnBatchDowi", "dbGrid1$ctl01$chkSel", "on", "dbGrid1$ctl02$chkSel", "on"))
        SiteFixture.Store("delete from workItems where wiId in ('W0811', 'W0812'); delete from cases where rcId in ('RC0811', 'RC0812')")
    End Sub

    <Fact>
    Public Sub BatchPageFillsTheTickedFieldsAndCommitsTheItems()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Const url As String = "main/todoBatch.aspx?tid=1&rtid=1&swiIds=WI0008&srcIds=RC0002"
        Assert.Contains("备注：", b.Get(url))
        ' Each field to fill goes as a pair, chkN=on and txtN=value, here for fields 14, 1 and 3.
        ' OK tells the parent frame the batch succeeded, and admin's to-do list then no longer
        ' shows the review item.
        Assert.Contains("window.parent.ReturnDeptsSet(true)", b.Submit(url, "", "btnOk", "确定", "chk14", "on", "txt14", "批量复核",
                                                                       "chk1", "on", "txt1", "王五", "chk3", "on", "txt3", "2026-12-12"))
        Assert.DoesNotContain("请复核", b.Get("main/todolist.aspx"))
    End Sub

    <Fact>
    Public Sub WorkListViewOpensAnItemReadOnly()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Contains("window.open('../Appfunc/main.aspx?repref=&rcId=RC0001&wiId=WI0002&aepUrl=../Main/todoViews.aspx&tid1=0&isReadOnly=1','_blank')",
                        b.Submit("main/todoViews.aspx", "dbGrid1$ctl01$ctl03"))
    End Sub

    <Fact>
    Public Sub DoneListIsNarrowedByTheDatesOfItsCondition()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim all As String = b.Get("Appfunc/havedone.aspx?tid=1&repref=1")
        ' Unfiltered, the done list holds both work items, and its links are written with &amp;.
        Assert.Contains("main.aspx?repref=1&amp;rcId=RC0003&amp;wiId=WI0005&amp;aepUrl=../Appfunc/haveDone.aspx&amp;tid1=1&amp;isReadOnly=1", all)
        Assert.Contains("wiId=WI0010", all)
        ' The condition page, given the same day as start and end, answers by sending the user to
        ' haveDone.aspx with ifHasCond=1.
        Assert.Contains("/Appfunc/haveDone.aspx?ifHasCond=1", b.Submit("Appfunc/DoWiCond.aspx", "", "btnQry", "查询", "cond", "rboCond", "txtStartDate", "2026-12-14", "txtEndDate", "2026-12-14"))
        ' This GET carries only ifHasCond=1, so the dates reach it from the browser's session. Of
        ' the two items, only WI0010 remains.
        Dim narrowed As String = b.Get("Appfunc/haveDone.aspx?ifHasCond=1")
        Assert.Contains("wiId=WI0010", narrowed)
        Assert.DoesNotContain("wiId=WI0005", narrowed)
    End Sub

    <Fact>
    Public Sub WorkInProgressIsListedWhereTheToDoListSendsTheUser()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' Admin's to-do list sends the main frame to Doing.aspx, and the two last requests ask for
        ' that page under both cases of its name.
        Assert.Contains("window.parent.main.location.href='../Appfunc/Doing.aspx'", b.Get("main/todolist.aspx"))
        Assert.Contains("ProcStateTree.aspx?wiId=WI0009", b.Get("Appfunc/Doing.aspx"))
        Assert.Contains("ProcStateTree.aspx?wiId=WI0009", b.Get("Appfunc/doing.aspx"))
    End Sub

    <Fact>
    Public Sub ADeputyWorksForTheUserWhoNamedHim()
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        Assert.Contains("<option value=""2"">张三</option>", b.Get("main/selectReplacer.aspx"))
        ' conid=4 keeps lisi working as himself, while conid=2 makes him act for user 2. After
        ' that, the same browser's to-do list shows user 2's item and the head frame has no
        ' personal menu.
        Assert.Contains("<title>欢迎您，[李四]</title>", b.Get("main/FrameSet.aspx?conid=4"))
        Assert.Contains("<title>代理登录 -- [李四]正在代理[张三]工作</title>", b.Get("main/Frameset.aspx?conid=2"))
        Assert.Contains("李四的差旅费报销，请审核", b.Get("main/todolist.aspx"))
        Assert.DoesNotContain("left_me.aspx", b.Get("main/head.aspx"))
    End Sub

    <Fact>
    Public Sub RegistrationRequestIsKeptOnce()
        Dim b As New Browser(mSite)
        Dim fields() As String = {"btnSubmit", "提交", "txtName", "赵六", "txtLogin", "zhaoliu", "txtPwd", "x", "txtDept", "销售部"}
        ' An anonymous browser sends the registration request.
        Dim done As String = b.Submit("main/userreq.aspx", "", fields)
        Assert.Contains("注册申请已提交", done)
        ' Tried again from the answer: refused, and the success text is gone.
        Dim f As New List(Of String)
        For Each m As Match In Regex.Matches(done, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            f.AddRange({m.Groups(1).Value, Net.WebUtility.HtmlDecode(m.Groups(2).Value)})
        Next
        ' The answer's hidden inputs and the same fields are posted again as they are. Since the
        ' login is now taken, the second post is refused and the success text does not come back.
        Dim again As String = b.Post("main/userreq.aspx", f.Concat(fields).ToArray())
        Assert.Contains("alert('登录名 zhaoliu 已被使用。')", again)
        Assert.DoesNotContain("注册申请已提交", again)
        ' A request without a name is refused with a prompt for it.
        Assert.Contains("请输入姓名。", b.Submit("main/userreq.aspx", "", "btnSubmit", "提交", "txtLogin", "x"))
    End Sub

    <Fact>
    Public Sub ErrorPopupAndOuterFrameShowWhatTheyAreGiven()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' showError HTML-encodes the message and turns its line break into breaks: "a<b", CR LF,
        ' "c" gives a&lt;b<br><br>c, two br for the one CR LF pair. Without errMessage the label
        ' is empty.
        Assert.Contains("<span id=""lblError"">a&lt;b<br><br>c</span>", b.Get("main/showError.aspx?errNumber=5&errMessage=" & Uri.EscapeDataString("a<b" & vbCrLf & "c")))
        Assert.Contains("<span id=""lblError""></span>", b.Get("main/showError.aspx?errNumber=5"))
        ' Framemain with op=dowi frames main.aspx for the same record and work item, with
        ' aepUrl=preMain.aspx, isReadOnly=0 and flag=B.
        Assert.Contains("src=""../Appfunc/main.aspx?repref=1&rcId=RC0001&wiId=WI0002&aepUrl=preMain.aspx&isReadOnly=0&flag=B""",
                        b.Get("main/Framemain.aspx?op=dowi&repref=1&rcId=RC0001&wiId=WI0002"))
    End Sub
End Class
