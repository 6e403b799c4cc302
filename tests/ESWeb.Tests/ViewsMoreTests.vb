Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The pickers, template downloads, export and the left frame's tree handlers, over HTTP as a signed-in user runs them.</summary>
<Collection("site")>
Public Class ViewsMoreTests
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    Private Shared Function Q(ByVal s As String) As String
        Return Uri.EscapeDataString(s)
    End Function

    ''' <summary>The texts of a tree's or list's nodes.</summary>
    Private Shared Function Texts(ByVal page As String, ByVal pattern As String) As String()
        Return (From m As Match In Regex.Matches(page, pattern) Select m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub TreeHandlersGiveTheLeftFramesNodes()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Equal("<TREENODES><TREENODE Text=""费用报销单 (财务报表)"" id=""1"" NavigateUrl=""../main/todolist.aspx?tid1=1&amp;repref=1""><TREENODE Text=""grpNode1"" id=""1"" NavigateUrl=""1_1"" /></TREENODE></TREENODES>",
                     b.Get("requesturl/getTreeWI.aspx?t=notGrp"))
        ' The records of template 1 grouped by 部门; those of zhangsan's waiting items; a view grouped by its 部门 column.
        Dim grp As String = b.Get("requesturl/getTreeGrp.aspx?flag=0&rtId=1&url=" & Q("rcFrame.aspx?repref=1"))
        Assert.Equal({"财务部", "销售部"}, Texts(grp, "Text=""([^""]*)"""))
        Assert.Contains("NavigateUrl=""rcFrame.aspx?repref=1&amp;fldId=%e9%83%a8%e9%97%a8_$&amp;fldV=%e8%b4%a2%e5%8a%a1%e9%83%a8_$""", grp)
        Assert.Equal({"销售部"}, Texts(b.Get("requesturl/getTreeGrp.aspx?flag=1&rtId=1_1&url=x"), "Text=""([^""]*)"""))
        Assert.Contains("fldId=F3_$", b.Get("requesturl/getTreeGrp.aspx?flag=3&rtId=1&url=view.aspx"))
        ' A flow without its task id, or a call without its flag, gives no nodes.
        Assert.Equal("<TREENODES/>", b.Get("requesturl/getTreeGrp.aspx?flag=1&rtId=1&url=x"))
        Assert.Equal("<TREENODES/>", b.Get("requesturl/getTreeGrp.aspx?rtId=1&url=x"))
        ' The item taken out to fill away from the site: the administrator has one, zhangsan none.
        Assert.Equal("{""text"":""empty"",""isOk"":true,""url"":""empty""}", b.Post("requesturl/getTreeProp.aspx?tid="))
        Assert.Contains("""url"":""../main/todolist.aspx?tid1=1&repref=1""", mSite.SignIn("admin", "admin").Post("requesturl/getTreeProp.aspx?tid="))
    End Sub

    <Fact>
    Public Sub TemplatesAreListedAndDownloadedAsWorkbooks()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Contains("<iframe src=""showRt.aspx""", b.Get("Appfunc/downloadXl.aspx"))
        Dim tree As String = b.Get("Appfunc/showRt.aspx")
        Assert.Equal({"财务报表", "费用报销单", "行政报表", "差旅申请单"}, Texts(tree, "data-index=""[\d.]+""[^>]*>([^<]*)<"))
        For Each id As String In {"1", "81"}
            Assert.Contains("data-id=""" & id & """", tree)
            Dim file As String = Regex.Match(b.Post("requesturl/getDloadRtUrl.aspx?sTid=" & id), """sRturl"":""\.\./([^""]*)""").Groups(1).Value
            Assert.StartsWith("PK", b.Get(file))
        Next
        Assert.Equal("{""isOk"":false,""errNum"":101,""errMsg"":""模板 99 不存在。""}", b.Post("requesturl/getDloadRtUrl.aspx?sTid=99"))
        Assert.Matches("id=""txtUserId"" type=""hidden"" value=""2""", b.Get("Appfunc/saveByXl.aspx"))
    End Sub

    <Fact>
    Public Sub ExportFollowsTheUsersTemplateRights()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.Contains("id=""hidRtId"" type=""hidden"" value=""1""", b.Get("Appfunc/Export.aspx?t=1&s=RC0003&f=R"))
        Dim reply As String = b.Post("requesturl/getExportUrl.aspx", "sTid", "1", "sPath", "D:\报表")
        Assert.StartsWith("PK", b.Get(Regex.Match(reply, """sRturl"":""http://[^/]*/([^""]*)""").Groups(1).Value))
        ' The folder is remembered for the next export.
        Assert.Contains("value=""D:\报表""", b.Get("Appfunc/Export.aspx?t=1"))
        ' Without a session nothing is written.
        Dim chart As String = Path.Combine(SiteFixture.Root, "site", "chart"), n As Integer = Directory.GetFiles(chart).Length
        Assert.Contains("""errNum"":-2", New Browser(mSite).Post("requesturl/getExportUrl.aspx", "sTid", "1", "sPath", "x"))
        Assert.True(Directory.GetFiles(chart).Length <= n)
        ' No right on template 81; lisi may not export template 1.
        Assert.Equal("您没有导出此报表的权限。", b.Get("Appfunc/Export.aspx?t=81"))
        Assert.Equal("您没有导出此报表的权限。", mSite.SignIn("lisi", "123456").Get("Appfunc/Export.aspx?t=1"))
    End Sub

    <Fact>
    Public Sub TreePickerShowsAStandardTree()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' A tree of values and a tree from a query (parent, key, text), picked for template 1 without an open record.
        Dim page As String = b.Get("Appfunc/scratch.aspx?rtId=1&id=5&r=5&c=1&treeName=" & Q("费用科目"))
        Assert.Equal({"差旅费", "交通", "住宿", "办公费", "办公用品"}, Texts(page, "data-id=""\d+""[^>]*>([^<]*)<"))
        Assert.Contains("initTree(true,false,0,0,0,'5')", page)
        Assert.Matches("<ul>\s*<li><a data-index=""0.0"" data-id=""2""[^>]*>财务部</a></li>",
                        b.Get("Appfunc/scratch.aspx?rtId=1&id=14&r=10&c=2&treeName=" & Q("组织机构")))
        Assert.Contains(Net.WebUtility.UrlEncode("标准树 无此树 不存在。").ToLower(),
                        b.Get("Appfunc/scratch.aspx?rtId=1&id=5&treeName=" & Q("无此树")).ToLower())
    End Sub

    ''' <summary>A new record of template 1 opened by the record page: its book key.</summary>
    Private Shared Function NewRecord(ByVal b As Browser) As String
        Return Regex.Match(b.Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRW&isReadOnly=0"), "var sKK = '([^']*)'").Groups(1).Value
    End Function

    <Fact>
    Public Sub PickersOfAnOpenRecordFollowItsCells()
        ' These pickers act on the record page's book.
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim k As String = NewRecord(b)
        Dim dept As String = Q(Q("[{""t"":0,""r"":2,""c"":4,""v"":""销售部""}]"))
        ' 报销人 lists the people of the record's 部门 (the cell the page passes), filled into 报销人 and 部门.
        Dim url As String = "Appfunc/popupList.aspx?k=" & k & "&name=" & Q("人员列表") & "&id=1&t=0&r=2&c=2&paras=0:2:4&data=" & dept
        Dim page As String = b.Get(url)
        Assert.Contains("<td>lisi</td><td>李四</td>", page)
        Assert.Contains("<td>wangwu</td><td>王五</td>", page)
        Assert.DoesNotContain("张三</td>", page)
        Assert.Contains("var fillFlds=""1,2"";", page)
        ' A condition of the filter page, opened from the list, narrows it.
        b.Submit("Appfunc/dataFilter.aspx?tbName=" & Q("人员列表"), "btnOk", "opDll12", "like", "ctl02", "王")
        page = b.Post(url, "__VIEWSTATE", Net.WebUtility.HtmlDecode(Regex.Match(page, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value), "btnSearch", "查询")
        Assert.Contains("王五", page)
        Assert.DoesNotContain("李四", page)
        ' The tree of the same 部门's people; the input variables of the record's manual rule; none for another rule.
        Assert.Contains("data-id=""销售部王五""", b.Get("Appfunc/scratch.aspx?k=" & k & "&treeName=" & Q("部门人员") & "&id=4&r=3&c=2&paras=0:2:4&data=" & dept))
        Assert.Contains("<td>1</td><td>设置预算</td><td>预算</td>", b.Get("Appfunc/InputVar.aspx?k=" & k & "&sSelRules=1"))
        Assert.Contains("msgbox ""没有需要输入的参数。""", b.Get("Appfunc/InputVar.aspx?k=" & k & "&sSelRules=7"))
        ' Without a record (no k) a list is picked from as data.
        Assert.Contains("<td>3</td><td>销售部</td>", b.Get("Appfunc/popupList.aspx?rtId=1&name=" & Q("部门列表") & "&id=2&data=%5B%5D"))
    End Sub
End Class
