Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The record frame and list, cell files and links, and the spreadsheet client's handlers, over HTTP as a user runs them.</summary>
<Collection("site")>
Public Class RecordListTests
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    ''' <summary>A record of template 1 with its 报销人.</summary>
    Private Shared Sub AddRecord(ByVal rcId As String, ByVal who As String, Optional ByVal creBy As Integer = 1)
        ' Writes two rows straight into the site's store: the case row of template 1, created by
        ' creBy, and the value of field 1 in row 1. The values go into the SQL text as they are,
        ' so rcId and who must not contain a single quote.
        SiteFixture.Store("insert into cases (rcId, rtId, creBy, creDate) values ('" & rcId & "', '1', " & creBy & ", '2026-12-14 10:00:00');" &
                  "insert into caseData (rcId, tId, rowNo, fldId, v) values ('" & rcId & "', 1, 1, 1, '" & who & "')")
    End Sub

    ''' <summary>The postback target of a row's link (lock-, delete-, unDo- ...) in the list, found by the row's record.</summary>
    Friend Shared Function RowLink(ByVal page As String, ByVal rcId As String, ByVal id As String) As String
        ' The row is found by the cell that holds rcId and is cut at the first following </tr>,
        ' using a lazy match across lines, so the link search stays inside that one row. The link
        ' id has the form id-number, and the postback target is the first argument of
        ' __doPostBack, between HTML-escaped quotes. The result is empty when the row has no such
        ' link, which the tests use to show that a link is gone.
        Dim row As String = Regex.Match(page, ">" & rcId & "</td>.*?</tr>", RegexOptions.Singleline).Value
        Return Regex.Match(row, "id=""" & id & "-\d+""[^>]*__doPostBack\(&#39;([^&]*)&#39;").Groups(1).Value
    End Function

    Private Shared Function Decrypt(ByVal s As String) As String
        ' Values arrive with JSON escapes inside the handler's answer, so Regex.Unescape removes
        ' them before DecryptMessage turns the text back into the record XML.
        Return New ESCal10.Calculator().DecryptMessage(Regex.Unescape(s), "")
    End Function

    <Fact>
    Public Sub RecordListPagesSortsLocksAndDeletes()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' The 21 records RC0101 to RC0121, plus RC0122, push the list past one page. 乙, added
        ' last, only shows on the next page until the list is sorted.
        For i As Integer = 101 To 121
            AddRecord("RC0" & i, "甲" & i)
        Next
        AddRecord("RC0122", "乙")
        ' The head and list pages below are requested without a template, so they rely on this
        ' frame having been opened first with repref=1.
        Assert.Contains("src=""rcHead.aspx""", b.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRWC"))
        Dim head As String = b.Get("Appfunc/rcHead.aspx")
        Assert.Contains("<b>费用报销单</b>", head)
        Assert.Contains("id=""btnAdd""", head)
        Assert.Contains("clkMenu(4)", head)

        Dim list As String = b.Get("Appfunc/dataQuery.aspx")
        ' The total is read from the label, so the delete below can expect exactly one fewer.
        Dim count As Integer = CInt(Regex.Match(list, "<span id=""lblRecordNum"">(\d+)</span>").Groups(1).Value)
        Assert.True(count >= 25)
        Assert.Contains(">上海出差</td>", list)
        Assert.DoesNotContain(">乙</td>", list)
        Assert.Contains(">乙</td>", b.Submit("Appfunc/dataQuery.aspx", "btnNext"))
        ' Sorted by 报销人, 乙 comes before the 甲 records, on the first page.
        Assert.Contains(">乙</td>", b.Submit("Appfunc/dataQuery.aspx", Regex.Match(list, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"" [^>]*>报销人<").Groups(1).Value))

        ' Row links are taken from the first list fetched, not from the sorted page that was just
        ' returned.
        Dim locked As String = b.Submit("Appfunc/dataQuery.aspx", RowLink(list, "RC0101", "lock"))
        Assert.Contains("已锁定", Regex.Match(locked, ">RC0101</td>.*?</tr>", RegexOptions.Singleline).Value)
        ' A locked row offers no delete link but keeps its open link, so RowLink gives empty for
        ' one and non-empty for the other.
        Assert.Equal("", RowLink(locked, "RC0101", "delete"))
        Assert.NotEqual("", RowLink(locked, "RC0101", "open"))

        Dim deleted As String = b.Submit("Appfunc/dataQuery.aspx", RowLink(list, "RC0102", "delete"))
        ' The count label is compared with the total read before the delete.
        Assert.Contains("<span id=""lblRecordNum"">" & count - 1 & "</span>", deleted)
        ' A record whose process is under way is not deleted.
        Dim refused As String = b.Submit("Appfunc/dataQuery.aspx", RowLink(list, "RC0002", "delete"))
        ' The refusal text comes back percent-encoded in lower case, hence EscapeDataString and
        ' ToLower, and the row stays in the list.
        Assert.Contains(Uri.EscapeDataString("该记录已由[王五]发起处理").ToLower(), refused)
        Assert.Contains(">RC0002</td>", refused)
    End Sub

    <Fact>
    Public Sub RecordListWithdrawsTheUsersFinishedWorkItem()
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        ' Each record gets two work items: one for 李四 (user 3, also the creator) and one for user
        ' 4. The second item's state1 is 0 for RC0201 and 1 for RC0202, and only RC0201 can then
        ' be withdrawn.
        For Each rc As String In {"RC0201", "RC0202"}
            AddRecord(rc, "李四", 3)
            SiteFixture.Store("insert into workItems (wiId, rcId, userId, state, tName, creDate, comDate, isFirst) values ('W" & rc & "a', '" & rc & "', 3, 2, '填报', '2026-12-14 10:00:00', '2026-12-14 10:00:00', 2);" &
                      "insert into workItems (wiId, rcId, userId, state, state1, tName, creDate) values ('W" & rc & "b', '" & rc & "', 4, 0, " & If(rc = "RC0201", 0, 1) & ", '财务审核', '2026-12-14 10:00:00')")
        Next
        ' The frame is opened first so that the list shows template 1.
        b.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRWC")
        Dim list As String = b.Get("Appfunc/dataQuery.aspx")
        Assert.Contains("MsgBox space(5) & ""撤回成功。""", b.Submit("Appfunc/dataQuery.aspx", RowLink(list, "RC0201", "unDo")))
        ' Once the item is withdrawn, the row no longer has an unDo link.
        Assert.Equal("", RowLink(b.Get("Appfunc/dataQuery.aspx"), "RC0201", "unDo"))
        ' The next step has been taken already.
        Assert.Contains(Uri.EscapeDataString("本工作项目下一步已处理，不能撤回。").ToLower(), b.Submit("Appfunc/dataQuery.aspx", RowLink(list, "RC0202", "unDo")))
    End Sub

    <Fact>
    Public Sub FileUploadPutsALinkIntoTheRecordsCell()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' newCaseByXl, posted with an empty k, starts a new record of template 1 and returns the
        ' book key that the handlers below take as k.
        Dim k As String = Regex.Match(b.Post("requesturl/newCaseByXl.aspx?k=", "TmpID", "1"), """k"":""(\w+)""").Groups(1).Value
        ' t, r, c and fld address sheet 0, row 3, column 2 and field 4. ExtraParas repeats the
        ' cell as 0-3-2 after a number that the page echoes back in its feedback call.
        Dim url As String = "Appfunc/FileUpload.aspx?k=" & k & "&t=0&r=3&c=2&fld=4"
        Assert.Contains("feedback("""", ""7"", ""InsertLink"", ""http://example.com/a"")",
                        b.Submit(url, "", "OpType", "InsertLink", "ExtraParas", "7|0-3-2", "hidFldId", "4", "hidUrl", "http://example.com/a"))
        ' Each call imports the record spec with the book key and decrypts it, so the link can be
        ' checked again after each change.
        Dim import As Func(Of String) = Function() Decrypt(Regex.Match(b.Post("requesturl/ImportExcel.aspx", "sRcid", "", "sRtId", "1", "sFlag", "Q", "sKK", k), """rcspec"":""([^""]*)""").Groups(1).Value)
        Assert.Contains("type=""@URL"" path="""" rtfId=""4"" sh=""1"" r=""3"" c=""2"" display=""http://example.com/a""", import())
        ' DeleteLink is a plain post answered with JSON, not a page, and it leaves the spec's
        ' links element empty.
        Assert.Equal("{""isOk"":true}", b.Post("Appfunc/FileUpload.aspx?k=" & k, "OpType", "DeleteLink", "ExtraParas", "7|0-3-2", "hidFldId", "4"))
        Assert.Contains("<links />", import())
        ' A picture with no file chosen.
        Assert.Contains("feedback(""文件上传失败"")", b.Submit(url, "", "OpType", "InsertImage", "ExtraParas", "8|0-3-2", "hidFldId", "4"))
    End Sub

    <Fact>
    Public Sub SpreadsheetClientStartsPreSavesAndImportsRecords()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' The answer carries the presave URL with a new work item id, the book key k and the
        ' encrypted record XML in FsXml.
        Dim r As String = b.Post("requesturl/newCaseByXl.aspx?k=", "TmpID", "1")
        Assert.Matches("""url1"":""presave.aspx\?repref=1&aepUrl=saveByXl.aspx&wiId=WI\d+""", r)
        Dim k As String = Regex.Match(r, """k"":""(\w+)""").Groups(1).Value
        Dim rc As String = Decrypt(Regex.Match(r, """FsXml"":""([^""]*)""").Groups(1).Value)
        Assert.Contains("<f i=""1"" s=""5"" bt=""2"" v=""张三"" />", rc)
        ' Field 4 starts empty. It is filled with 年会 before the XML is encrypted again and posted
        ' to the pre-save.
        rc = rc.Replace("<f i=""4"" s=""1"" bt=""2"" v="""" />", "<f i=""4"" s=""1"" bt=""2"" v=""年会"" />")
        Assert.Equal("{""isOk"":true}", b.Post("requesturl/preSaveByXl.aspx?k=" & k, "data", New ESCal10.Calculator().EncryptMessage(rc, "")))
        ' A pre-save rule that fails is reported, not success.
        SiteFixture.Store("insert into rules (ruleId, rtId, name, ruleType, op, spec) values (91, '1', '保存前', 2, '3', '<sets><set i=""4"">{事由}</set></sets>')")
        ' Finally removes rule 91 even when the assertion fails, so later tests never meet it.
        Try
            ' errMsg holds the rule's name followed by its expression {事由}.
            Assert.Contains("""errMsg"":""保存前: {事由}""", b.Post("requesturl/preSaveByXl.aspx?k=" & k, "data", New ESCal10.Calculator().EncryptMessage(rc, "")))
        Finally
            SiteFixture.Store("delete from rules where ruleId = 91")
        End Try
        ' Two records are added and imported by their rcId with an empty key. Each spec holds that
        ' record's own field-1 value, and sFilter names 张三, the signed-in user.
        For Each rec As String() In {New String() {"RC0301", "丙"}, New String() {"RC0302", "丁"}}
            AddRecord(rec(0), rec(1), 2)
            r = b.Post("requesturl/ImportExcel.aspx", "sRcid", rec(0), "sRtId", "1", "sFlag", "B", "sKK", "")
            Assert.Contains("""sName"":""费用报销单""", r)
            Assert.Contains("""sFilter"":""张三""", r)
            Assert.Contains("<f i=""1"" s=""5"" bt=""2"" v=""" & rec(1) & """ />", Decrypt(Regex.Match(r, """rcspec"":""([^""]*)""").Groups(1).Value))
        Next
        ' An unknown template is answered with an errMsg, not a new key.
        Assert.Contains("""errMsg"":""模板 99 不存在。""", b.Post("requesturl/newCaseByXl.aspx?k=" & k, "TmpID", "99"))
    End Sub

    <Fact>
    Public Sub OpenLinkSendsAUrlLinkWithTheCellsValue()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' Field 1 becomes a URL link with the parameter who=1 only for this test. Finally restores
        ' it, because other tests open field 1 as a link to a record.
        SiteFixture.Store("update xlFields set linkType = 2, linkUrl = 'http://example.com/find', linkPara = 'who=1' where id = 1")
        Try
            Dim k As String = Regex.Match(b.Post("requesturl/newCaseByXl.aspx?k=", "TmpID", "1"), """k"":""(\w+)""").Groups(1).Value
            ' The parameter who carries the value of the cell at row 2, column 2 (张三 on a new
            ' record), percent-encoded into the link.
            Assert.Contains("href=""http://example.com/find?who=%e5%bc%a0%e4%b8%89""", b.Get("requesturl/openLink.aspx?k=" & k & "&fld=1&r=2&c=2"))
            ' A field that does not exist.
            Dim r As String = b.Get("requesturl/openLink.aspx?k=" & k & "&fld=99&r=2&c=2")
            ' The error text arrives percent-encoded in lower case, and the answer closes the
            ' window.
            Assert.Contains(Uri.EscapeDataString("链接字段无效。").ToLower(), r)
            Assert.Contains("window.close()", r)
        Finally
            SiteFixture.Store("update xlFields set linkType = 1, linkUrl = '', linkPara = '报销人=1' where id = 1")
        End Try
    End Sub
End Class
