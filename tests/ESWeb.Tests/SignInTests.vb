Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The sign-in jobs, over HTTP as a user runs them.</summary>
<Collection("site")>
Public Class SignInTests
    Private ReadOnly mSite As SiteFixture
    ''' <summary>
    ''' Referrer sent to the sign-in pages that check where a request comes from.
    ''' </summary>
    Private Const Portal As String = "http://127.0.0.1:8080/portal.html"

    Public Sub New(ByVal site As SiteFixture)
        mSite = site
    End Sub

    Private Shared Function Status(ByVal page As String) As String
        ' Returns the text of the lblStatus label, or empty when the page has no such label.
        Return Regex.Match(page, "id=""lblStatus""[^>]*>([^<]*)<").Groups(1).Value
    End Function

    <Fact>
    Public Sub IndexShowsNoticesAndRegisterLink()
        Dim page As String = New Browser(mSite).Get("index.aspx")
        Assert.Contains("年终结账通知", page)
        Assert.Contains("document.all(""re"").style.display='inline'", page)
    End Sub

    <Fact>
    Public Sub IndexRefusesTheStandardEdition()
        ' The label holds only the prefix 登录失败：, and no frameset link is written.
        Dim page As String = New Browser(mSite).Submit("index.aspx", "btnSubmit", "txtUid", "admin", "txtPwd", "admin")
        Assert.Equal("登录失败：", Status(page))
        Assert.DoesNotContain("frameset.aspx", page)
    End Sub

    <Fact>
    Public Sub IndexShowsTheServersErrorOnAWrongPassword()
        Dim page As String = New Browser(mSite).Submit("index.aspx", "btnSubmit", "txtUid", "admin", "txtPwd", "nope")
        Assert.Equal("用户名或密码错误。", Status(page))
    End Sub

    <Fact>
    Public Sub IndexAsksForTheUserName()
        Dim page As String = New Browser(mSite).Submit("index.aspx", "btnSubmit", "txtUid", "", "txtPwd", "x")
        Assert.Equal("登录失败：用户名不能为空。", Status(page))
    End Sub

    <Fact>
    Public Sub MainLoginRefusesEditionOneAndStrangers()
        Dim b As New Browser(mSite)
        ' With the portal referrer, 张三 is sent to showError instead of the frameset.
        Dim page As String = b.PostFrom("main/login.aspx", Portal, "txtUser", "zhangsan", "txtPwd", "123456")
        Assert.Contains("../Main/showError.aspx?errMessage=", page)
        Assert.DoesNotContain("frameset.aspx", page)
        ' A referrer from another host is refused with 来源不正确, percent-encoded, and a call without
        ' parameters shows 传入参数不正确。 in the label.
        page = b.Get("main/login.aspx?uid=zhangsan", "http://elsewhere.example/")
        Assert.Contains(Uri.EscapeDataString("来源不正确").ToLower(), page.ToLower())
        Assert.Equal("传入参数不正确。", Status(b.Get("main/login.aspx")))
    End Sub

    <Fact>
    Public Sub CustomLoginOpensASessionThatLeaveEnds()
        Dim b As New Browser(mSite)
        Assert.Equal("{\""isOk\"":true}", b.Post("requesturl/customlogin.aspx", "uLogin", "lisi", "uPwd", "123456", "uOp", "login"))
        ' The session is accepted: the same user comes in again without a password.
        Assert.Equal("{\""isOk\"":true}", b.Post("requesturl/customlogin.aspx", "uLogin", "lisi"))
        ' checkOut is posted twice; after that, signing in again without a password fails, so the
        ' session is gone.
        b.Post("requesturl/leave.aspx", "useBy", "checkOut")
        b.Post("requesturl/leave.aspx", "useBy", "checkOut")
        Assert.Contains("isOk\"":false", b.Post("requesturl/customlogin.aspx", "uLogin", "lisi"))
    End Sub

    <Fact>
    Public Sub CustomLoginGivesTheServersError()
        Dim r As String = New Browser(mSite).Post("requesturl/customlogin.aspx", "uLogin", "lisi", "uPwd", "bad")
        Assert.Equal("{\""isOk\"":false,\""errMsg\"":\""登录失败：用户名或密码错误。\""}", r)
    End Sub

    <Fact>
    Public Sub IndexEndsALiveSession()
        Dim b As New Browser(mSite)
        b.Post("requesturl/customlogin.aspx", "uLogin", "zhangsan", "uPwd", "123456")
        ' Opening index.aspx ends the live session, so the password-less sign-in that follows is
        ' refused.
        b.Get("index.aspx")
        Assert.Contains("isOk\"":false", b.Post("requesturl/customlogin.aspx", "uLogin", "zhangsan"))
    End Sub

    <Fact>
    Public Sub PreMainHandsTheSignInToTheBrowser()
        Dim b As New Browser(mSite)
        ' With the portal referrer, preMain puts the login into a hidden field and calls
        ' GetparmsLogin in the browser.
        Dim page As String = b.Get("externalLink/preMain.aspx?login=zhangsan&pwd=123456&op=login", Portal)
        Assert.Matches("id=""hidUserLogin""[^>]*value=""zhangsan""", page)
        Assert.Contains("GetparmsLogin();", page)
        ' The same request without a referrer is answered with an errMessage.
        Assert.Contains("errMessage=", b.Get("externalLink/preMain.aspx?login=zhangsan&pwd=123456&op=login"))
    End Sub
End Class
