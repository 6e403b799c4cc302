Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The personal settings (sa/): password, deputies and grid style, over HTTP as a user runs them.</summary>
<Collection("site")>
Public Class PersonalTests
    Private ReadOnly mSite As SiteFixture

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    Private Shared Function Status(ByVal page As String) As String
        Return Regex.Match(page, "id=""lblStatus""[^>]*>([^<]*)<").Groups(1).Value
    End Function

    <Fact>
    Public Sub AnExpiredPasswordIsChangedAndTheNewOneSignsIn()
        Assert.Contains("密码已过期", New Browser(mSite).Post("requesturl/customlogin.aspx", "uLogin", "wangwu", "uPwd", "123456"))
        ' The page as the sign-in opens it when the server asks for a change.
        Dim b As Browser = mSite.SignIn("zhangsan", "123456")
        Const Url As String = "sa/chgPwd.aspx?exp=1&login=wangwu"
        Dim page As String = b.Submit(Url, "btnOk", "txtOldPwd", "123456", "txtNewPwd", "n1", "txtNewPwd1", "n2")
        Assert.Contains("您的密码已过期，请设置新密码。", page)
        Assert.Equal("两次输入的新密码不一致。", Status(page))
        Assert.Equal("原密码不正确。", Status(b.Submit(Url, "btnOk", "txtOldPwd", "bad", "txtNewPwd", "n1", "txtNewPwd1", "n1")))
        Assert.Equal("密码修改成功。", Status(b.Submit(Url, "btnOk", "txtOldPwd", "123456", "txtNewPwd", "n1", "txtNewPwd1", "n1")))
        mSite.SignIn("wangwu", "n1")
    End Sub

    <Fact>
    Public Sub TheDatabaseAdministratorCannotChangeThePasswordHere()
        Dim page As String = mSite.SignIn("admin", "admin").Get("sa/chgPwd.aspx")
        Assert.Contains("数据库管理员不能在此修改密码。", page)
        Assert.DoesNotContain("txtOldPwd", page)
    End Sub

    <Fact>
    Public Sub DeputiesAreSavedShownAgainAndRevoked()
        Dim b As Browser = mSite.SignIn("admin", "admin")
        Assert.Contains("请至少选择一个代理人。", b.Submit("sa/AgentSet.aspx", "btn_save"))
        ' A date the server refuses is reported, and the page does not go on to say it saved.
        Assert.DoesNotContain("保存成功。", b.Submit("sa/AgentSet.aspx", "btn_save", "hidIds", "3", "hidNames", "李四", "hidSphere", "0",
                                                      "hidAllTmpIds", "1", "txtBeginDate", "abc"))
        Assert.Contains("保存成功。", b.Submit("sa/AgentSet.aspx", "btn_save", "hidIds", "3", "hidNames", "李四", "hidSphere", "0",
                                               "hidAllTmpIds", "1", "rdoEnd", "rdoNoDate"))
        ' Saved with the page's own dates (today, no end), the deputy may work for the user at once.
        Assert.Contains("<option value=""1"">系统管理员</option>", mSite.SignIn("lisi", "123456").Get("main/selectReplacer.aspx"))
        Dim page As String = b.Get("sa/AgentSet.aspx")
        Assert.Matches("<tr id=""AG3""><td[^>]*>3</td><td[^>]*>1</td><td>销售部</td><td>李四</td>.*'part' selected.*费用报销单", page)
        ' The template picker the row opens lists the class and ticks the row's template.
        page = b.Get("sa/frmSelectTmp.aspx?row=1&Ids=1&Names=" & Uri.EscapeDataString("费用报销单"))
        Assert.Matches("data-index=""0.0""[^>]*>财务报表</a>", page)
        Assert.Matches("checked=""checked"" /></td><td[^>]*>1</td>", page)
        Assert.DoesNotContain("id=""AG3""", b.Submit("sa/AgentSet.aspx", "tbn_revoke"))
        Assert.DoesNotContain("id=""AG3""", b.Get("sa/AgentSet.aspx"))
    End Sub

    <Fact>
    Public Sub TheSavedGridStyleComesBackAtTheNextSignInUntilRestored()
        Dim page As String = mSite.SignIn("lisi", "123456").Submit("sa/styledesign.aspx", "btn_save", "txt_titbgcolor", "#ff0000", "bold", "rdo_boldYes")
        Assert.Contains("保存成功。", page)
        Dim b As Browser = mSite.SignIn("lisi", "123456")
        page = b.Get("sa/styledesign.aspx")
        Assert.Contains("value=""#ff0000"" name=""txt_titbgcolor""", page)
        Assert.Contains("id=""rdo_boldYes"" type=""radio"" name=""bold"" checked=""checked""", page)
        Assert.Matches("background-color:#ff0000;[^>]*font-weight:bold;(.|\n)*销售订单", b.Submit("sa/styledesign.aspx", "btn_ll", "bold", "rdo_boldYes"))
        Assert.Contains("已恢复为默认样式。", b.Submit("sa/styledesign.aspx", "btn_huifu"))
        Assert.Contains("value=""#c9d7e4"" name=""txt_titbgcolor""", mSite.SignIn("lisi", "123456").Get("sa/styledesign.aspx"))
    End Sub
End Class
