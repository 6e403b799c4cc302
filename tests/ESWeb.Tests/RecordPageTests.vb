Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Filling in and saving a record on Appfunc/main.aspx and the handlers it calls, over HTTP as a user runs them.</summary>
<Collection("site")>
Public Class RecordPageTests
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    ''' <summary>The book key and the save URL of an opened record page.</summary>
    Private Shared Function Key(ByVal page As String) As String
        ' The key is a hex string from the page's sKK script variable. The requesturl handlers in
        ' these tests take it as k.
        Return Regex.Match(page, "var sKK = '([0-9a-f]+)'").Groups(1).Value
    End Function

    Private Shared Function SaveUrl(ByVal page As String) As String
        ' The saveUrl set in the page's script loses its leading ../, so it becomes relative to
        ' the site root. It is then unescaped, because it is written as a JavaScript string.
        Return Regex.Unescape(Regex.Match(page, "ES.ActiveBook.saveUrl = ""\.\./([^""]+)""").Groups(1).Value)
    End Function

    Private Shared Function Edit(ByVal b As Browser, ByVal k As String, ByVal r As Integer, ByVal c As Integer, ByVal v As String) As String
        ' Sends one cell edit to requestCal as a JSON array of sheet t, row r, column c and value
        ' v, and repeats the cell in the form fields. v is placed between quotes as given, so it
        ' must not contain a double quote. The answer lists the cells that the calculation
        ' changed.
        Return b.Post("requesturl/requestCal.aspx?k=" & k, "data", "[{""t"":0,""r"":" & r & ",""c"":" & c & ",""v"":""" & v & """}]",
                      "auto", "31", "t", "0", "r", CStr(r), "c", CStr(c))
    End Function

    ''' <summary>Opens a waiting work item from the to-do list (the row with desc) and returns its record page.</summary>
    Private Shared Function OpenWorkItem(ByVal b As Browser, ByVal desc As String) As String
        Dim list As String = b.Get("main/todolist.aspx")
        ' Only the text before desc is searched, so the last grid postback button found there
        ' belongs to desc's row. The page posted back holds the record URL, which is HTML-decoded
        ' (for &amp;) before it is opened.
        Dim btn As String = Regex.Matches(list.Substring(0, list.IndexOf(desc)), "__doPostBack\(&#39;(dbGrid1\$ctl\d+\$ctl01)&#39;").Cast(Of Match)().Last().Groups(1).Value
        Dim url As String = Regex.Match(b.Submit("main/todolist.aspx", btn), "Appfunc/main\.aspx\?[^""']+").Value
        Return b.Get(WebUtility.HtmlDecode(url))
    End Function

    <Fact>
    Public Sub NewRecordIsComputedSavedAndOpensAgainReadOnly()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' This query opens a new, editable record of template 1, with 报销人 already filled with the
        ' signed-in user's name.
        Dim page As String = b.Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0")
        Assert.Contains("ES.ActiveBook.readonly = false;", page)
        Assert.Contains(">张三</a></td>", page)
        Dim k As String = Key(page)
        Edit(b, k, 3, 2, "出差")
        Edit(b, k, 5, 3, "2")
        ' With 2 at row 5, column 3 and 3.5 at row 5, column 4, the computed cell at row 8, column
        ' 5 becomes 7, shown as 7.00.
        Assert.Contains("{""txt"":""7.00"",""c"":5,""t"":0,""r"":8,""v"":""7""}", Edit(b, k, 5, 4, "3.5"))
        ' An empty data array makes rtlverify check the record as the server holds it; it passes
        ' once every required cell is filled.
        Assert.Equal("{\""isOk\"":true}", b.Post("requesturl/rtlverify.aspx?k=" & k, "data", "[]"))
        ' A new record's first save offers the next one (the template's promptNext).
        Dim saved As String = b.Submit(SaveUrl(page), "btnSave", "GridUser$ctl01$txtUser", "3")
        ' The save answer calls handleSaveResponse in the parent with the prompt and a main.aspx
        ' URL for the next record.
        Assert.Matches("parent.handleSaveResponse\(""[^""]*"",""保存成功！\\u003cbr\\u003e是否继续新增？"","""",""main.aspx\?[^""]+""\)", saved)
        ' The new record's id is already in the page from before the save.
        Dim rcId As String = Regex.Match(page, "var sRcid_main = '(\w+)'").Groups(1).Value
        ' flag R reopens the saved record read-only, and the typed and computed values show as
        ' cell text.
        Dim again As String = b.Get("Appfunc/main.aspx?repref=1&rcId=" & rcId & "&flag=R")
        Assert.Contains("ES.ActiveBook.readonly = true;", again)
        ' A template without tables opens read-only too.
        Assert.Contains("ES.ActiveBook.readonly = true;", b.Get("Appfunc/main.aspx?repref=81&flag=R"))
        Assert.Contains(">出差</td>", again)
        Assert.Contains(">7.00</td>", again)
        ' 报销人's link opens 张三's first record, not the new one.
        Assert.Contains("rcId=RC0003&amp;", b.Get("requesturl/openLink.aspx?k=" & Key(again) & "&fld=1&r=2&c=2"))
    End Sub

    <Fact>
    Public Sub ARecordStartedWithNewCanBeDeletedByItsCreator()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim page As String = b.Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0")
        ' The unusual 事由 text lets the list be filtered down to this one record.
        Edit(b, Key(page), 3, 2, "新增后删除")
        b.Post("requesturl/rtlverify.aspx?k=" & Key(page), "data", "[]")
        Assert.Contains("保存成功", b.Submit(SaveUrl(page), "btnSave", "GridUser$ctl01$txtUser", "3"))
        ' The frame is opened with a filter on 事由, so the new record's row is in the list that
        ' follows.
        b.Get("Appfunc/rcFrame.aspx?repref=1&flag=TRWC&fldId=" & Uri.EscapeDataString("事由_$") & "&fldV=" & Uri.EscapeDataString("新增后删除_$"))
        Dim rcId As String = Regex.Match(page, "var sRcid_main = '(\w+)'").Groups(1).Value
        Assert.NotEqual("", RecordListTests.RowLink(b.Get("Appfunc/dataQuery.aspx"), rcId, "delete"))
    End Sub

    <Fact>
    Public Sub EmptyRequiredFieldStopsTheSave()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim k As String = Key(b.Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0"))
        ' Clearing row 2, column 2 (B2, the 报销人 cell) makes the verification fail.
        Edit(b, k, 2, 2, "")
        Dim r As String = b.Post("requesturl/rtlverify.aspx?k=" & k, "data", "[]")
        ' The verify answer is escaped JSON, so the check includes the escaped quote.
        Assert.Contains("isOk\"":false", r)
        Assert.Contains("B2&nbsp;不能为空", r)
        ' An edit after the session is gone is answered with the sign-in message.
        Assert.Contains("""errNum"":64", New Browser(mSite).Post("requesturl/requestCal.aspx?k=" & k, "data", "[]", "auto", "1", "t", "0", "r", "2", "c", "2"))
    End Sub

    <Fact>
    Public Sub DetailRowsAreInsertedDeletedAndLoaded()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim url As String = "Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0"
        ' Inserting two rows at row 6 of sheet 0 moves the detail cell with fid 7 to row 8. 合计
        ' still appears after row header 10.
        Dim page As String = b.Submit(url, "btnInsertRow", "txtCurSheet", "0", "hidCurR", "6", "hidCurC", "2", "hidNumIns", "2")
        Assert.Contains("<td x=""8"" y=""3"" class=""x2"" s=""0"" fid=""7""", page)
        Assert.Contains(">合计</td>", page.Substring(page.IndexOf("<th style=""height:18pt;"" x=""10""")))
        Dim k As String = Key(page)
        ' getRows returns the same inserted row from the server's copy of the book, but with
        ' single quotes and unquoted coordinates.
        Assert.Contains("<td x=8 y=3 class='x2' s='0' fid='7'", b.Get("requesturl/getRows.aspx?k=" & k & "&sheetNo=0&begin=8&n=1&header=1"))
        ' expendForm asks for one more row at row 5, column 3 and answers expand true.
        Assert.Contains("""expand"":true", b.Post("requesturl/expendForm.aspx?k=" & k, "data", "[]", "cs", "0", "cr", "5", "cc", "3", "num", "1", "fillnum", "0", "flds", ""))
        ' Submit fetches the page again, so the delete acts on a freshly opened record. Removing
        ' one row puts 合计 within 200 characters after row header 7.
        page = b.Submit(url, "btnDelRow", "txtCurSheet", "0", "hidCurR", "6", "hidCurC", "2", "hidNumDel", "1")
        Assert.Contains(">合计</td>", page.Substring(page.IndexOf("<th style=""height:18pt;"" x=""7"""), 200))
    End Sub

    <Fact>
    Public Sub WorkItemGoesToTheNextUserAndIsSentBack()
        ' desc identifies the same row in both users' to-do lists.
        Const desc As String = "张三的会议费报销，请审批"
        Dim lisi As Browser = mSite.SignIn("lisi", "123456")
        Dim page As String = OpenWorkItem(lisi, desc)
        Assert.Contains("ES.ActiveBook.readonly = false;", page)
        Assert.Contains(">年会</td>", page)
        ' Fetching the save URL without posting shows the send-on dialog, which names the next
        ' step 财务审核.
        Dim dialog As String = lisi.Get(SaveUrl(page))
        Assert.Contains("window.parent.preSaveDialogIsShow();", dialog)
        Assert.Contains("<td>财务审核</td>", dialog)
        ' Saving with user 2 as the next handler passes the item on, and 张三 then finds it in his
        ' list.
        Assert.Contains("保存成功", lisi.Submit(SaveUrl(page), "btnSave", "GridUser$ctl01$txtUser", "2"))
        Dim zhangsan As Browser = mSite.SignIn("zhangsan", "123456")
        page = OpenWorkItem(zhangsan, desc)
        ' Adding submit=btnUntreadWi to the save URL sends the item back: it leaves 张三's list and
        ' returns to 李四's.
        Assert.Contains("退回成功", zhangsan.Get(SaveUrl(page) & "&submit=btnUntreadWi"))
        Assert.DoesNotContain(desc, zhangsan.Get("main/todolist.aspx"))
        Assert.Contains(desc, lisi.Get("main/todolist.aspx"))
    End Sub

    <Fact>
    Public Sub NextUsersArePickedByDepartment()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' Depts=2 shows department 2 as a tree node with a checkbox and data-id T_2.
        Assert.Matches("<input type=""checkbox""[^>]*/>\s*<a [^>]*data-id=""T_2""", b.Get("Appfunc/selUser1.aspx?ExceptCom=0&Roles=1&Depts=2&rtId=1&userIds=&userNames="))
        ' The department grid lists 李四 but not 张三.
        Dim users As String = b.Get("Appfunc/SelGrid.aspx?u=3&p=Dept&m=&s=0&r=1")
        Assert.Contains("<option value=""3"">李四</option>", users)
        Assert.DoesNotContain("张三", users)
    End Sub

    <Fact>
    Public Sub HandlersApplyRulesDrawChartsAndGiveTheSchedule()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim page As String = b.Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0")
        Dim k As String = Key(page)
        Assert.Contains("{""txt"":""500"",""c"":2,""t"":0,""r"":9,""v"":""500""}",
                        b.Post("requesturl/applyRules.aspx?k=" & k, "data", "[]", "t", "Grid0", "r", "-1", "c", "-1", "rules", "1", "input", "1,预算,500"))
        ' The chart path is read from the page's image source and posted back to getChart.
        Dim chart As String = Regex.Match(page, "src='(\.\./chart/[^']+)'").Groups(1).Value
        Assert.Equal("{""isOk"":true}", b.Post("requesturl/getChart.aspx?k=" & k, "p", chart, "t", "4", "data", "[]"))
        Assert.Contains("\""rc\"":", b.Post("requesturl/getprintdata.aspx?k=" & k, "data", "[]", "options", "0,0,1", "activesheet", "0"))
        Assert.Equal("{""isOk"":true}", b.Post("requesturl/common.aspx?k=" & k, "opType", "flush", "data", "[{""t"":0,""r"":3,""c"":2,""v"":""x""}]"))
        ' The schedule of WI0002 starts with WI0001, step 填报, handled by 李四.
        Assert.Contains("{""wi"":[{""wiId"":""WI0001"",""tName"":""填报"",""userName"":""李四""", b.Get("requesturl/procstatetree.aspx?wiId=WI0002"))
    End Sub

    <Fact>
    Public Sub NewRecordEntersItsWorkflowAndARefusedSendOnSavesNothing()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Dim page As String = b.Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0")
        ' The work item id is read from the save URL and used at the end to check where the record
        ' went.
        Dim wiId As String = Regex.Match(SaveUrl(page), "wiId=(WI\d+)").Groups(1).Value
        ' Before anything is sent, the dialog names the first step, 部门审批.
        Assert.Contains("<td>部门审批</td>", b.Get(SaveUrl(page)))
        Edit(b, Key(page), 3, 2, "未送出的事由")
        b.Post("requesturl/rtlverify.aspx?k=" & Key(page), "data", "[]")
        ' Saving without a chosen handler answers with an errMessage in the URL, so the page is
        ' URL-decoded before the check.
        Assert.Contains("errMessage=请为流程节点 部门审批 选择处理人。", WebUtility.UrlDecode(b.Submit(SaveUrl(page), "btnSave")))
        Dim rcId As String = Regex.Match(page, "var sRcid_main = '(\w+)'").Groups(1).Value
        ' The refused save stored nothing: the typed 事由 is absent from the read-only record.
        Assert.DoesNotContain("未送出的事由", b.Get("Appfunc/main.aspx?repref=1&rcId=" & rcId & "&flag=R"))
        Assert.Contains("保存成功", b.Submit(SaveUrl(page), "btnSave", "GridUser$ctl01$txtUser", "3"))
        ' Saving with user 3 succeeds, and the schedule shows 部门审批 assigned to 李四.
        Assert.Contains("""tName"":""部门审批"",""userName"":""李四""", b.Get("requesturl/procstatetree.aspx?wiId=" & wiId))
    End Sub

    <Fact>
    Public Sub LinkedFieldOpensTheLinkedRecord()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        ' RC0004 opens read-only; field 1 at row 2, column 2 is rendered as a GotoLink call that
        ' carries the page's key.
        Dim page As String = b.Get("Appfunc/main.aspx?repref=1&rcId=RC0004&flag=R")
        Dim k As String = Key(page)
        Assert.Contains("GotoLink(1,2,2,'" & k & "');"">张三</a>", page)
        Dim linked As String = b.Get("requesturl/openLink.aspx?k=" & k & "&fld=1&r=2&c=2")
        ' openLink answers with a page whose form posts to a read-only main.aspx of the linked
        ' record.
        Assert.Matches("action=""/Appfunc/main\.aspx\?repref=1&amp;rcId=\w+&amp;flag=R&amp;", linked)
        Assert.Contains(">张三</a></td>", linked)
        ' Without r and c the link has no cell, and the handler reports that in errMessage.
        Assert.Contains("errMessage=未指定链接位置。", WebUtility.UrlDecode(b.Get("requesturl/openLink.aspx?k=" & k & "&fld=1")))
    End Sub

    ' The record page's own script: leaving, pickers, files in cells, the schedule, the user picker.

    <Fact>
    Public Sub LeavingTheRecordPageReleasesTheRecord()
        ' Each Browser holds its own session. While 李四 has the work item open, 张三's editable open
        ' of RC0004 fails with pageLoadError.
        Dim lisi As Browser = mSite.SignIn("lisi", "123456"), zhangsan As Browser = mSite.SignIn("zhangsan", "123456")
        Dim k As String = Key(OpenWorkItem(lisi, "张三的会议费报销，请审批"))
        Const url As String = "Appfunc/main.aspx?repref=1&rcId=RC0004&flag=TRWC&isReadOnly=0"
        Assert.Contains("pageLoadError = true", zhangsan.Get(url))
        ' leaveMain with 李四's key releases the record. 张三 then opens it and leaves again, so 李四
        ' can reopen the item for editing.
        lisi.Post("requesturl/leave.aspx?k=" & k, "useBy", "leaveMain")
        zhangsan.Post("requesturl/leave.aspx?k=" & Key(zhangsan.Get(url)), "useBy", "leaveMain")
        Assert.Contains("ES.ActiveBook.readonly = false;", OpenWorkItem(lisi, "张三的会议费报销，请审批"))
    End Sub

    <Fact>
    Public Sub AReloadedRecordPageKeepsTheRecord()
        Dim lisi As Browser = mSite.SignIn("lisi", "123456"), zhangsan As Browser = mSite.SignIn("zhangsan", "123456")
        Const url As String = "Appfunc/main.aspx?repref=1&rcId=RC0004&flag=TRWC&isReadOnly=0"
        ' The reloaded page opens the record before the old page's leave arrives.
        Dim k As String = Key(lisi.Get(url)), k2 As String = Key(lisi.Get(url))
        ' The first key's leave does not free the record, because the same user's second page
        ' still holds it.
        lisi.Post("requesturl/leave.aspx?k=" & k, "useBy", "leaveMain")
        Assert.Contains("pageLoadError = true", zhangsan.Get(url))
        ' Only the leave for the second key frees the record for 张三.
        lisi.Post("requesturl/leave.aspx?k=" & k2, "useBy", "leaveMain")
        Dim page As String = zhangsan.Get(url)
        Assert.Contains("ES.ActiveBook.readonly = false;", page)
        ' The record is released again, so later tests can open RC0004.
        zhangsan.Post("requesturl/leave.aspx?k=" & Key(page), "useBy", "leaveMain")
    End Sub

    <Fact>
    Public Sub ListFieldNamesItsListAndParametersToThePage()
        Dim page As String = mSite.SignIn("zhangsan", "123456").Get("Appfunc/main.aspx?repref=1&aepUrl=rcFrame.aspx&flag=TRWC&isReadOnly=0")
        ' The list field's cell carries s=3 and fid 1. Its list name and parameters sit in the
        ' page's script data as escaped JSON.
        Assert.Contains("s=""3"" fid=""1""", page)
        Assert.Contains("人员列表,1\"":[\""1\"",\""0:2:4\""]", page)
    End Sub

    <Fact>
    Public Sub ProcessLinksOpenTheSchedulePage()
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        ' The to-do list links each process to ProcStateTree with a leading ../, which is dropped
        ' so the link is relative to the site root.
        Dim link As String = Regex.Match(b.Get("main/todolist.aspx"), "href=""\.\./(Appfunc/ProcStateTree\.aspx\?wiId=WI\d+)""").Groups(1).Value
        Assert.Contains("id=""tabSchedule""", b.Get(link))
    End Sub

    <Fact>
    Public Sub UserPickerLeavesTheSaverOutAndSwitchesToRoles()
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Const url As String = "Appfunc/selUser1.aspx?ExceptCom=1&Roles=1&Depts=2&rtId=1&userIds=&userNames="
        ' ExceptCom=1 is kept in a hidden field for the postbacks that follow.
        Assert.Matches("id=""hidExceptCom""[^>]*value=""1""", b.Get(url))
        ' Posting cboDR with Role switches the picker from departments to roles: T_1 is shown and
        ' department T_2 is gone.
        Dim roles As String = b.Submit(url, "cboDR", "cboDR", "Role")
        Assert.Contains("data-id=""T_1""", roles)
        Assert.DoesNotContain("data-id=""T_2""", roles)
    End Sub
End Class
