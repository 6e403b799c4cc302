Imports System.Linq
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The administration jobs (sys/), over HTTP as an administrator runs them.</summary>
<Collection("site")>
Public Class AdminTests
    ''' <summary>
    ''' xUnit gives this SiteFixture to every class of the "site" collection, MainFrameTests among
    ''' them, so users, roles and rights changed here stay changed for those tests too.
    ''' </summary>
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    ''' <summary>
    ''' A new Browser runs the check without the session of the test's own signed-in browser. The
    ''' sign-in answer only has to contain "true" somewhere.
    ''' </summary>
    Private Function CanSignIn(ByVal login As String, ByVal pwd As String) As Boolean
        Return New Browser(mSite).Post("requesturl/customlogin.aspx", "uLogin", login, "uPwd", pwd).Contains("true")
    End Function

    ''' <summary>The text of column col of each data row of the grid grd.</summary>
    Private Shared Function Column(ByVal page As String, ByVal col As Integer, Optional ByVal grid As String = "grd") As String()
        ' Singleline lets the dot cross line breaks. The lazy match stops at the first closing
        ' table tag, so a table nested in the grid would cut it short. When no table has that id,
        ' t is empty and the result is an empty array, which the Assert.Empty checks rely on.
        Dim t As String = Regex.Match(page, "<table[^>]*id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
        ' Skip(1) drops the header row. For each other row, the cell at index col is taken, its
        ' inner tags stripped, entities decoded and spaces trimmed: a row of <td>1</td><td><a
        ' href="#">admin</a></td> gives "admin" for col 1. A row with fewer than col + 1 cells
        ' throws, so every data row must have the asked column.
        Return Regex.Matches(t, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Skip(1).
            Select(Function(r) WebUtility.HtmlDecode(Regex.Replace(Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline)(col).Groups(1).Value, "<[^>]*>", "")).Trim()).ToArray()
    End Function

    ''' <summary>The message of the error window a page opens.</summary>
    Private Shared Function ErrorMessage(ByVal page As String) As String
        ' The value runs up to the next ampersand or double quote and is URL-decoded, so a plus
        ' becomes a space. With no errMessage in the page, the group is empty and the result is an
        ' empty string.
        Return WebUtility.UrlDecode(Regex.Match(page, "errMessage=([^&""]*)").Groups(1).Value)
    End Function

    ''' <summary>
    ''' This is the user grid of department 1, with the department name passed as a URL-encoded
    ''' parameter. Several tests post back to this same address.
    ''' </summary>
    Private Const UsersOfCompany As String = "sys/sysShowGrd.aspx?t=user&rootDeptId=1&rootDeptName=%E6%80%BB%E5%85%AC%E5%8F%B8"

    <Fact>
    Public Sub UsersListPagesAndSorts()
        Dim b As Browser = mSite.SignIn("sysadm", "admin")
        Assert.Contains("sysShowGrd.aspx?t=user&amp;rootDeptId=1", b.Get("sys/sysUsersSet.aspx"))
        Dim first As String = b.Get(UsersOfCompany)
        ' Column 3 holds the login. The first page shows exactly these two logins, and the next
        ' page the following two.
        Assert.Equal({"admin", "zhangsan"}, Column(first, 3))
        Dim nextPage As String = b.Submit(UsersOfCompany, "btnNext")
        Assert.Equal({"lisi", "wangwu"}, Column(nextPage, 3))
        Assert.Contains("id=""lblCurPage"">2<", nextPage)
        Dim sorted() As String = Column(b.Submit(UsersOfCompany, "grd$ctl01$ctl02"), 3)
        ' CompareOrdinal above zero means the first row sorts after the second, so this click on
        ' the header control is expected to sort descending.
        Assert.True(String.CompareOrdinal(sorted(0), sorted(1)) > 0)
    End Sub

    <Fact>
    Public Sub UnlockAndClearPasswordLetTheUserIn()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Assert.False(CanSignIn("zhouqi", "123456"))
        ' Array.IndexOf gives -1 when the login is not on the grid's first page, and "-1" would
        ' then be sent as the row. The same row index picks the user for both the unlock and the
        ' clear-password buttons.
        Dim row As String = CStr(Array.IndexOf(Column(b.Get(UsersOfCompany), 3), "zhouqi"))
        Assert.Contains("alert('用户已解锁。')", b.Submit(UsersOfCompany, "btnUnLock", "hidCurruntRow", row))
        Assert.True(CanSignIn("zhouqi", "123456"))
        Assert.Contains("alert('密码已清空。')", b.Submit(UsersOfCompany, "btnClearPwd", "hidCurruntRow", row))
        ' After clearing, only an empty password signs in and the old one is refused.
        Assert.True(CanSignIn("zhouqi", ""))
        Assert.False(CanSignIn("zhouqi", "123456"))
    End Sub

    <Fact>
    Public Sub DeletingUsersKeepsBuiltInOnes()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' The first delete has no hidisDel and is answered with a setDel call naming each picked
        ' user from its "id|name" pair. Only the second submit, with hidisDel=1 and id 62 alone,
        ' is checked to remove the user from the grid and from sign-in.
        Assert.Contains("setDel('62','吴八','系统管理员')", b.Submit(UsersOfCompany, "btnDelete", "hidSelIds", "62|吴八,1|系统管理员"))
        b.Submit(UsersOfCompany, "btnDelete", "hidSelIds", "62", "hidisDel", "1")
        Assert.DoesNotContain("wuba", Column(b.Get(UsersOfCompany), 3))
        Assert.False(CanSignIn("wuba", "123456"))
    End Sub

    <Fact>
    Public Sub DepartmentIsAddedAdministeredAndDeleted()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Const Add As String = "sys/sysDept.aspx?superDeptId=1&superDeptName=%E6%80%BB%E5%85%AC%E5%8F%B8"
        Const Depts As String = "sys/sysShowGrd.aspx?t=dept&rootDeptId=1&rootDeptName=x"
        Assert.Contains("sysShowGrd.aspx?t=dept&amp;rootDeptId=1", b.Get("sys/sysDeptsSet.aspx"))
        Assert.Equal("部门编号和部门名称不能为空。", ErrorMessage(b.Submit(Add, "btnOk", "txtNo", "", "txtName", "审计部")))
        Assert.Contains("ReturnDeptsSet(true)", b.Submit(Add, "btnOk", "txtNo", "0103", "txtName", "审计部"))
        Dim list As String = b.Get(Depts)
        ' The new department's id is read from column 5 of the row whose column 2 holds its name.
        ' If the name is missing, IndexOf gives -1 and the indexer throws.
        Dim id As String = Column(list, 5)(Array.IndexOf(Column(list, 2), "审计部"))
        Dim admins As String = "sys/sysDeptAdmin.aspx?deptId=" & id & "&deptName=x"
        ' Ticking the checkbox of the grid's first row and pressing OK saves the tick, and
        ' reloading shows the box checked.
        Assert.Contains("AfterDeptAdmin()", b.Submit(admins, "btnOk", "grd$ctl01$chk", "on"))
        Assert.Matches("name=""grd\$ctl01\$chk"" checked", b.Get(admins))
        ' Department 3 still holds departments or users, so deleting it alone is refused with an
        ' alert. In the mixed list "3,<new id>", the new department is deleted while 3 is reported
        ' as not deleted.
        Assert.Contains("alert('部门 销售部 下还有部门或用户，不能删除。')", b.Submit(Depts, "btnDelete", "hidSelIds", "3", "hidisDel", "1"))
        Assert.Contains("以下部门未能删除：[3]", b.Submit(Depts, "btnDelete", "hidSelIds", "3," & id, "hidisDel", "1"))
        Assert.DoesNotContain("审计部", Column(b.Get(Depts), 2))
    End Sub

    <Fact>
    Public Sub RoleIsSavedWithItsMembers()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' hidAclUsers takes a comma-separated list of user ids, here 60 and 61. The reloaded role
        ' page lists them as its two members in column 2.
        Assert.Contains("setRoleAfter(true)", b.Submit("sys/SysRole.aspx", "btnOk", "txtName", "出纳", "txtDesc", "出纳人员", "hidAclUsers", "60,61"))
        Assert.Equal("角色 出纳 已存在。", ErrorMessage(b.Submit("sys/SysRole.aspx", "btnOk", "txtName", "出纳")))
        Dim roles As String = b.Get("sys/ShowSelectRoles.aspx")
        ' The role's id is taken from the value of the option that shows its name on the role
        ' picker.
        Dim id As String = Regex.Match(roles, "<option[^>]*value=""(\d+)"">出纳<").Groups(1).Value
        Dim role As String = b.Get("sys/SysRole.aspx?roleId=" & id & "&roleName=%E5%87%BA%E7%BA%B3")
        Assert.Contains("value=""出纳人员""", role)
        Assert.Equal({"赵六", "周七"}, Column(role, 2))
    End Sub

    <Fact>
    Public Sub RoleUsersAreSaved()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Const Users As String = "sys/sysRoleUser.aspx?roleId=61&roleName=%E5%AE%A1%E8%AE%A1"
        ' Role 61 starts without users. hidAclUsers "2,4" gives it two, which the page then lists
        ' in column 3 with a count of 2. A role id that has no role gives an error naming that id.
        Assert.Empty(Column(b.Get(Users), 3))
        Assert.Contains("AfterRoleUser()", b.Submit(Users, "btnOk", "hidAclUsers", "2,4"))
        Dim page As String = b.Get(Users)
        Assert.Equal({"张三", "王五"}, Column(page, 3))
        Assert.Contains("共有2个用户", page)
        Assert.Equal("角色 999 不存在。", ErrorMessage(b.Submit("sys/sysRoleUser.aspx?roleId=999&roleName=x", "btnOk")))
    End Sub

    <Fact>
    Public Sub TemplateRightsAreSaved()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Assert.Contains(">财务报表</a>", b.Get("sys/sysTmpSet.aspx"))
        Const Auth As String = "sys/sysTmpAuth.aspx?rtId=1&rtName=x"
        Dim row As String = "用户|周七|0||全部部门|False|True|False|False|True|False|False|False|0|False|False|False||||61|False||||1"
        ' hidData holds one rule per line, split by LF, with fields split by "|". Saving answers
        ' with the updated table, so the names in column 1 are checked on the reply, and the
        ' department scope in column 4 on a fresh load.
        Dim page As String = b.Submit(Auth, "linkSave", "hidData", "角色|财务|0|3|销售部|True|True|True|False|True|False|False|False|3|False|False|False|||1|1|False||||2" & vbLf & row)
        Assert.Equal({"财务", "周七"}, Column(page, 1, "tbAcl"))
        Assert.Equal({"销售部", "全部部门"}, Column(b.Get(Auth), 4, "tbAcl"))
        ' A row of only three fields is refused with an error page. The next load still shows the
        ' two rows saved before, so a failed save leaves the stored rights as they were.
        Assert.Contains("errMessage=", b.Submit(Auth, "linkSave", "hidData", "角色|财务|0"))
        Assert.Equal({"财务", "周七"}, Column(b.Get(Auth), 1, "tbAcl"))
        ' The seed's rights again, which the other tests rely on.
        b.Submit(Auth, "linkSave", "hidData", String.Join(vbLf, StandInRulesTests.SeedRights))
    End Sub

    <Fact>
    Public Sub LinkIsAddedAndEdited()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Const Add As String = "sys/DefinedUrl.aspx?sType=AddRs"
        ' These fields are shared by both saves: the view and open choices, role 61 and department
        ' 2 as id and "id|name" pairs, and a tick and a value for the first grid row.
        Dim fields() As String = {"cboIsView", "是", "cboIsOpen", "否", "hidRoleIds", "61", "hidRoles", "61|审计", "hidDepts", "2|财务部", "grd$ctl01$ctl00", "on", "grd$ctl01$ctl01", "uid"}
        ' Concat appends the name field. With the name empty, saving is refused with an error
        ' page.
        Assert.Equal("链接名称不能为空。", ErrorMessage(b.Submit(Add, "btnSave", fields.Concat({"txtUrlName", ""}).ToArray())))
        Assert.Contains("IsAddNextRecord();", b.Submit(Add, "btnSave", fields.Concat({"txtUrlName", "审计系统", "txtUrlPath", "audit.example.com"}).ToArray()))
        ' The list shows the new link; its edit entry carries the list's page and order.
        Dim list As String = b.Submit("sys/DefinedUrlList.aspx", "grd$ctl01$ctl00")
        ' The edit link is the first href after the cell holding the new link's name. HtmlDecode
        ' turns &amp; back into & so the link can be requested and its end matched.
        Dim editUrl As String = WebUtility.HtmlDecode(Regex.Match(list, "<td>审计系统</td>.*?href=""(DefinedUrl[^""]*)""").Groups(1).Value)
        Assert.EndsWith("&sSendDgridCurPage=0&sSendDgridSortExp=name+asc", editUrl)
        ' Posting the same header control to a list that already carries the name-ascending order
        ' gives the first two names swapped. So that click reverses the order that the edit link
        ' records.
        Assert.Equal(Column(list, 0).Take(2).Reverse(), Column(b.Submit("sys/DefinedUrlList.aspx?sSendDgridSortExp=name+asc", "grd$ctl01$ctl00"), 0).Take(2))
        Dim edit As String = b.Get("sys/" & editUrl)
        Assert.Contains("value=""审计系统""", edit)
        Assert.Contains("value=""uid""", edit)
        Assert.Contains("ShowLinkAcl('61','\u5ba1\u8ba1','2','\u8d22\u52a1\u90e8')", edit)
    End Sub

    <Fact>
    Public Sub RolesListLeadsToTheRoleAndItsMembers()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' The role's row: its edit and members entries.
        Dim links As Func(Of String, String()) = Function(role) Regex.Match(b.Get("sys/sysRolesSet.aspx"), "<td>" & role & "</td>.*?href=""([^""]*)"".*?href=""([^""]*)""").
            Groups.Cast(Of Group)().Skip(1).Select(Function(g) "sys/" & WebUtility.HtmlDecode(g.Value)).ToArray()
        Assert.Contains("setRoleAfter(true)", b.Submit("sys/SysRole.aspx", "btnOk", "txtName", "稽核"))
        ' Renaming through the role's edit link saves under the new name, and the row with the old
        ' name is gone.
        Assert.Contains("setRoleAfter(true)", b.Submit(links("稽核")(0), "btnOk", "txtName", "稽核组"))
        Assert.DoesNotContain("<td>稽核</td>", b.Get("sys/sysRolesSet.aspx"))
        Assert.Contains("value=""稽核组""", b.Get(links("稽核组")(1)))
    End Sub

    <Fact>
    Public Sub TemplateListShowsTheClassAndLeadsToItsRights()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' n=T81 narrows the list to one template, while n=T-1 lists both. The first sysTmpAuth
        ' link on the full list opens the rights of template 1, as its hidden rtId field shows.
        Assert.Equal({"差旅申请单"}, Column(b.Get("sys/sysShowTmpList.aspx?n=T81"), 0))
        Dim all As String = b.Get("sys/sysShowTmpList.aspx?n=T-1")
        Assert.Equal({"费用报销单", "差旅申请单"}, Column(all, 0))
        Dim auth As String = WebUtility.HtmlDecode(Regex.Match(all, "href=""(sysTmpAuth[^""]*)""").Groups(1).Value)
        Assert.Contains("id=""hidRtId"" type=""hidden"" value=""1""", b.Get("sys/" & auth))
    End Sub

    <Fact>
    Public Sub CompanyProfileIsSaved()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' A bank account with a non-digit is refused. Saving the fax and the day then keeps both,
        ' with the day as the selected option of selDay.
        Assert.Equal("银行帐号只能包含数字。", ErrorMessage(b.Submit("sys/GlobalInfo.aspx", "btnOk", "txtBankAccount", "62x")))
        Assert.Contains("alert('保存成功！')", b.Submit("sys/GlobalInfo.aspx", "btnOk", "txtFax", "010-87654321", "selDay", "5"))
        Dim page As String = b.Get("sys/GlobalInfo.aspx")
        Assert.Contains("value=""010-87654321""", page)
        Assert.Contains("<option selected=""selected"" value=""5"">", page)
    End Sub

    <Fact>
    Public Sub WorkAndDesignAreHandedOver()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Const Job As String = "sys/sysHandOverJob.aspx?userId=61&userName=%E5%91%A8%E4%B8%83"
        Assert.Equal({"费用报销单"}, Column(b.Get(Job), 0))
        ' refreshSelf with hidUserIds 60 adds that user as an option on the page. Nothing is
        ' handed over yet: a plain OK on the page as first loaded leaves the item with user 61.
        Dim picked As String = b.Submit(Job, "refreshSelf", "hidUserIds", "60", "hidUserNames", "赵六")
        Assert.Contains("<option value=""60"">赵六</option>", picked)
        b.Submit(Job, "btnOk")
        Assert.Equal({"费用报销单"}, Column(b.Get(Job), 0))
        Dim f As New List(Of String)
        ' The hidden inputs of the page on which user 60 was added are copied; the pattern needs
        ' type before name. OK and user 60 in the first row's drop-down are then appended. Sending
        ' them as they are through Post gives the server that page's state, and the item moves
        ' from user 61 to user 60.
        For Each m As Match In Regex.Matches(picked, "<input type=""hidden"" name=""([^""]*)""[^>]*value=""([^""]*)""")
            f.AddRange({m.Groups(1).Value, WebUtility.HtmlDecode(m.Groups(2).Value)})
        Next
        f.AddRange({"btnOk", "确定", "grd$ctl01$ddlUser", "60"})
        Assert.Contains("AfterDeptAdmin()", b.Post(Job, f.ToArray()))
        Assert.Empty(Column(b.Get(Job), 0))
        Assert.Equal({"费用报销单"}, Column(b.Get("sys/sysHandOverJob.aspx?userId=60&userName=x"), 0))

        Const Design As String = "sys/sysHandOverDesign.aspx?userId=60&userName=%E8%B5%B5%E5%85%AD"
        Assert.Equal({"费用报销单", "报销查询"}, Column(b.Get(Design), 1))
        ' Design rights move from user 60 to user 1, chosen in selUser. Afterwards 60 lists none
        ' and user 1 lists the same two.
        Assert.Contains("alert('设计权限移交成功。')", b.Submit(Design, "btnOk", "selUser", "1"))
        Assert.Empty(Column(b.Get(Design), 1))
        Assert.Equal({"费用报销单", "报销查询"}, Column(b.Get("sys/sysHandOverDesign.aspx?userId=1&userName=x"), 1))
    End Sub

    <Fact>
    Public Sub PickersOfferWhatTheStoreHolds()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        ' The user picker, refreshed on tree node 0.1, lists two logins. The department pickers
        ' show the passed ids checked, the role picker lists role 1 among the selected, and the
        ' class picker carries "1|name" as data-id.
        Dim users As String = b.Submit("sys/selectUsers.aspx?Ids=3", "refreshSelf", "tvTreeView", "0.1", "hidIndex", "0.1", "hidrootDeptId", "")
        Assert.Equal({"lisi", "wangwu"}, Column(users, 3))
        Assert.Matches("name=""tvTreeView\$c"" value=""0.0"" checked", b.Get("sys/sysSelectDepts.aspx?dept=2"))
        Assert.Matches("name=""grdDepts\$ctl03\$ctl00"" checked", b.Get("sys/ShowSelectDepts.aspx?Ids=3&Nms=x&row=0"))
        Assert.Matches("id=""lstSelRoles""[^>]*>\s*<option value=""1"">财务<", b.Get("sys/ShowSelectRoles.aspx?Ids=1"))
        Assert.Contains("data-id=""1|财务报表""", b.Get("sys/ShowRtClass.aspx?sRtClass=x&sRtClassId=1"))
    End Sub
End Class
