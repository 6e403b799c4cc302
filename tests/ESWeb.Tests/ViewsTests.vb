Imports System.IO
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The log, notice, message, view and verify-code jobs, over HTTP as a signed-in user runs them.</summary>
<Collection("site")>
Public Class ViewsTests
    ''' <summary>
    ''' The fixture is shared with the other "site" classes, so rows this class stores, such as the
    ''' log lines and the message, stay in the store.
    ''' </summary>
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    ''' <summary>The cell texts of a grid's rows, one string a row.</summary>
    Private Shared Function Rows(ByVal page As String) As List(Of String)
        ' Singleline lets .*? cross lines and stop at the grid's first </table>; the tags in each
        ' row become spaces, runs of whitespace collapse, and Skip(1) drops the header, so
        ' "<tr><td>a</td><td>b</td></tr>" gives "a b".
        Dim grid As String = Regex.Match(page, "<table[^>]*id=""dbGrid1"".*?</table>", RegexOptions.Singleline).Value
        Return (From m As Match In Regex.Matches(grid, "<tr.*?</tr>", RegexOptions.Singleline)
                Select Regex.Replace(Regex.Replace(m.Value, "<[^>]*>", " "), "\s+", " ").Trim()).Skip(1).ToList()
    End Function

    <Fact>
    Public Sub LogShowsAUsersLinesOfAPeriodAndText()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' One day and operator 2 give exactly two lines, and each row's cells run description,
        ' time, report and user name.
        Dim r As List(Of String) = Rows(b.Get("Appfunc/log.aspx?type=5&startdate=2026-12-03&enddate=2026-12-03&operator=2"))
        Assert.Equal(2, r.Count)
        Assert.StartsWith("删除一张费用报销单 2026-12-03 16:00:00 费用报销单 张三", r(0))
        ' A date that is no date sets no bound; the text narrows the lines.
        r = Rows(b.Get("Appfunc/log.aspx?type=5&startdate=2026-12-01&enddate=abc&operator=2&desc=" & Uri.EscapeDataString("删除")))
        Assert.Equal(1, r.Count)
        ' Without an operator the signed-in user's own lines are shown.
        Assert.All(Rows(b.Get("Appfunc/log.aspx?type=4")), Sub(x) Assert.EndsWith("系统管理员", x))
        ' A column sorts all the lines, not only the page shown (15 a page): the oldest comes first by its text.
        For i As Integer = 1 To 16
            ' Sixteen lines for user 61, one more than a page; only the 11th's line starts with A
            ' (A11, then M12 to M26), so the first row being A11 after sorting the first column
            ' shows that all lines are sorted.
            SiteFixture.Store("insert into logs (logTime, userId, funcName, descr, appNo, logType) values (@p0, 61, '报表 - 保存', @p1, 3, 2)",
                              "2026-11-" & (10 + i) & " 08:00:00", If(i = 1, "A", "M") & (10 + i))
        Next
        Assert.StartsWith("A11 ", Rows(b.Submit("Appfunc/log.aspx?type=5&startdate=2026-11-01&enddate=2026-11-30&operator=61", "dbGrid1$ctl00$ctl00"))(0))
    End Sub

    <Fact>
    Public Sub NoticeListLinksTheValidNoticesThatOpenOneByOne()
        ' A browser that has not signed in reads notices; id 2 is listed with DB=ESApp1, and the
        ' disabled notice's title is not.
        Dim list As String = New Browser(mSite).Get("Appfunc/noticeList.aspx")
        Assert.Contains("Appfunc/notice1.aspx?id=2&rcid=&DB=ESApp1", list)
        Assert.DoesNotContain("旧版模板停用", list)
        Dim one As String = New Browser(mSite).Get("Appfunc/notice1.aspx?id=2&DB=ESApp1")
        Assert.Contains("系统维护通知", one)
        Assert.Contains("两小时。<br>维护期间", one)
        ' An expired notice shows nothing.
        Assert.DoesNotContain("旧版费用报销单", New Browser(mSite).Get("Appfunc/notice1.aspx?id=3&DB=ESApp1"))
    End Sub

    <Fact>
    Public Sub CurrentMsgPopsUpTheMessagesSentSinceTheLastLook()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Assert.DoesNotContain("popmsg(""", b.Get("Appfunc/currentMsg.aspx"))
        ' The pause puts the message's whole-second sendTime after the first look, which must have
        ' shown nothing.
        Threading.Thread.Sleep(2000)
        SiteFixture.Store("insert into messages (userId, sendTime, content) values (2, @p0, '报销单已退回')", Now.ToString("yyyy-MM-dd HH:mm:ss"))
        ' The page looks again once searchMsgTime (at least 60 seconds) has passed.
        Threading.Thread.Sleep(60000)
        Assert.Contains("popmsg(""您有[1]条新消息"",""报销单已退回"")", b.Get("Appfunc/currentMsg.aspx"))
    End Sub

    <Fact>
    Public Sub ViewPagesSortsAndExportsToAFile()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' Seven users are listed, and sorting the first column puts the logins in alphabetical
        ' order.
        Assert.Equal(7, Rows(b.Get("Appfunc/view.aspx?repref=1")).Count)
        Dim sorted As List(Of String) = Rows(b.Submit("Appfunc/view.aspx?repref=1", "dbGrid1$ctl00$ctl00"))
        Assert.Equal({"admin", "lisi", "sysadm", "wangwu", "wuba", "zhangsan", "zhouqi"}, sorted.Select(Function(x) x.Split(" "c)(0)).ToArray())
        ' exportAll=true writes every row to a file, and the path part of the absolute sRturl is
        ' fetched.
        Dim reply As String = b.Post("requesturl/getexportviewurl.aspx?exportAll=true", "sPath", "exports")
        Dim file As String = Regex.Match(reply, """sRturl"":""http://[^/]*/([^""]*)""").Groups(1).Value
        ' The file is tab-separated with a header; a leading U+FEFF is trimmed and lines split on
        ' CRLF or LF, so only the header and the first row are compared.
        Assert.Equal("登录名" & vbTab & "姓名" & vbTab & "部门" & vbLf & "admin" & vbTab & "系统管理员" & vbTab & "总公司",
                     String.Join(vbLf, b.Get(file).TrimStart(ChrW(&HFEFF)).Split({vbCrLf, vbLf}, StringSplitOptions.None).Take(2)))
        ' A view that does not exist reports the server's error.
        Assert.Contains(Net.WebUtility.UrlEncode("查询 99 不存在。").ToLower(), b.Get("Appfunc/view.aspx?repref=99").ToLower())
    End Sub

    <Fact>
    Public Sub DoneItemsConditionIsKeptForTheNextVisit()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' rboCond picks the date-range option; the reply sends the user to haveDone with
        ' ifHasCond=1, and the choice and end date return on the next GET.
        Dim reply As String = b.Submit("Appfunc/DoWiCond.aspx", "", "cond", "rboCond", "txtStartDate", "2026-12-01", "txtEndDate", "2026-12-31", "btnQry", "查询")
        Assert.Contains("haveDone.aspx?ifHasCond=1", reply)
        Dim page As String = b.Get("Appfunc/DoWiCond.aspx")
        Assert.Matches("value=""rboCond"" checked=""checked""", page)
        Assert.Contains("value=""2026-12-31""", page)
    End Sub

    <Fact>
    Public Sub VerifyCodeDrawsAPictureAndRefusesAWrongCode()
        Dim b As New Browser(mSite)
        Dim img As String = Regex.Match(b.Get("requesturl/getImgCode.aspx?sType=0"), """oImg"":""([^""]*)""").Groups(1).Value
        Assert.StartsWith("GIF8", b.Get(img))
        ' A wrong code with sType=1 gives errNum 481, and a request with no sType gives 484.
        Assert.Contains("""errNum"":481", b.Get("requesturl/getImgCode.aspx?sType=1&sSendVfCode=x"))
        Assert.Contains("""errNum"":484", b.Get("requesturl/getImgCode.aspx"))
    End Sub

    <Fact>
    Public Sub DataFilterKeepsTheConditionsOfAStandardList()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim url As String = "Appfunc/dataFilter.aspx?tbName=" & Uri.EscapeDataString("人员列表")
        ' One row a field of the list; a condition without a value is dropped.
        Assert.Contains("window.close();", b.Submit(url, "btnOk", "opDll12", "like", "ctl02", "张", "opDll11", "="))
        Dim page As String = b.Get(url)
        ' The lookahead stops at the row's end, so the value 张 has to sit in the 姓名 row itself.
        Assert.Matches(New Regex("<td>姓名</td>(?:(?!</tr>).)*value=""张""", RegexOptions.Singleline), page)
        Assert.Contains(Net.WebUtility.UrlEncode("标准列表 无此列表 不存在。").ToLower(),
                        b.Get("Appfunc/dataFilter.aspx?tbName=" & Uri.EscapeDataString("无此列表")).ToLower())
    End Sub
End Class
