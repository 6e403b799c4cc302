' Runs the login page: on the first request it ends any existing session and sets up the form from
' application settings and saved cookies, and on a postback the submit button sends the typed
' values to submit, which logs in through ESSa10.ESAgent. Page_Load shows or hides the OTP field,
' the server and database rows, the verification-code panel, the notices, the news and the
' replacer option, and checks the configured server for auto-registration. submit refuses the
' Standard edition, checks the one-time password when both the server and the user require it,
' chooses between the main frameset and the replacer page, records the login and calls SaveCookie.
' Errors go through doError, and the thisConn object carries the connection and login state.
' Session("iErrPwdTimes") counts failed password attempts across postbacks.
Imports ESBase10
Imports Resources.res

Imports System            '函數庫
Imports System.Web        '文件輸入處理
Public Class index
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Native OTP check that submit calls with the user id, the typed code and the application's
    ''' bin folder; submit treats a return of 0 as success and shows any other value to the user as
    ''' an error code.
    ''' </summary>
    Private Declare Function OtpAuth Lib "ESOtpAuth.dll" (ByRef uid As String, ByRef pwd As String, Optional ByRef cfgFillFullPath As String = "") As Short
    ''' <summary>
    ''' Values compared against the first field of the verifyCodeAtLogin setting.
    ''' </summary>
    Private Enum vfshowList
        nShow = 0 '不顯示
        yShow = 1 '顯示
    End Enum

    ''' <summary>
    ''' Nothing in this class changes this flag, so doError writes messages to lblStatus instead of
    ''' going back in the browser history.
    ''' </summary>
    Private mbLocal As Boolean = True
    Private thisstyle As ESWeb10.inc.styleInfo = New ESWeb10.inc.styleInfo
    ''' <summary>
    ''' Typed views of the context profile and application instance; Overloads hides the inherited
    ''' members of the same name.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Only the first request builds the form; a postback only keeps the OTP textbox in step with
    ''' its checkbox, and the button's ServerClick handler then does the login.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If (Not IsPostBack) Then
            If (Not mRm Is Nothing) Then
                Page.DataBind()
            End If
            ' A connection left from an earlier visit is logged out before the session is
            ' abandoned, so opening the login page always starts a fresh session.
            If Not Session("conn") Is Nothing Then
                logout(Me)
            End If
            Session.Abandon()
            If getSettings("useOtpAuth", "0") = "1" Then
                pnlUseOtpAuth.Visible = True
                ' The ESWebOTP cookie restores the user's last OTP choice; without the cookie the
                ' checkbox and textbox keep their markup defaults.
                If Request.Cookies("ESWebOTP") IsNot Nothing Then
                    If Request.Cookies("ESWebOTP")("OtpAuth") <> Nothing AndAlso Request.Cookies("ESWebOTP")("OtpAuth") = "1" Then
                        chkOtpAuth.Checked = True
                        txtOtpAuth.Style.Item("display") = ""
                    Else
                        chkOtpAuth.Checked = False
                        txtOtpAuth.Style.Item("display") = "none"
                    End If
                End If
            Else
                pnlUseOtpAuth.Visible = False
                chkOtpAuth.Checked = False
                txtOtpAuth.Style.Item("display") = "none"
            End If
            ' A setting of "0" hides both rows of the field; any other value or a missing setting
            ' leaves them shown.
            If getSettings("ShowServer", "1") = "0" Then
                HideTr(trDBServer)
                HideTr(trDBServer1)
            End If
            If getSettings("ShowDB", "1") = "0" Then
                HideTr(trDB)
                HideTr(trDB1)
            End If

            Dim db As String
            Dim serverName As String
            serverName = getSettings("Server", "")
            db = getSettings("DB", "")

            txtServerName.Text = serverName
            txtDB.Text = db

            ' With a configured server, a trial connection asks ESHome whether users may register
            ' themselves and shows or hides the client element "re" to match. Any failure is
            ' caught and ignored, so the page still renders when the server is unreachable.
            If serverName <> "" Then
                Try
                    GetThisConn(thisConn, txtServerName.Text, getSettings("Port", ""), db)
                    Dim oHome As ESSa10.ESHome = New ESSa10.ESHomeClass
                    oHome.conn(thisConn.m_state)
                    Dim Ra As Boolean = oHome.AutoRegUser
                    oHome = Nothing
                    Dim StrJavaScript As String = ""
                    If Ra Then
                        StrJavaScript = "document.all(""re"").style.display='inline'"
                    Else
                        StrJavaScript = "document.all(""re"").style.display='none'"
                    End If

                    innerScript(Me, StrJavaScript, "JavaScript", "showMsgClientScript", False, 1)
                Catch ex As Exception

                End Try

            End If
            ' With saveLogin on, the cookies fill in the last user name and database, and the
            ' cookie database replaces the DB setting put in txtDB above.
            If getSettings("saveLogin", "0") = "1" Then
                If Not Request.Cookies("ESWeb") Is Nothing Then
                    If Request.Cookies("ESWeb")("userName") <> Nothing Then
                        If Request.Cookies("ESWeb")("userName") <> "" Then
                            txtUid.Text = Server.UrlDecode(Request.Cookies("ESWeb")("userName"))
                        End If
                    End If
                End If

                If Not Request.Cookies("ESWebdb") Is Nothing Then
                    If Request.Cookies("ESWebdb")("db") <> Nothing Then
                        If Request.Cookies("ESWebdb")("db") <> "" Then
                            txtDB.Text = Server.UrlDecode(Request.Cookies("ESWebdb")("db"))
                        End If
                    End If
                End If
            End If
            ' verifyCodeAtLogin is read as a comma list and only its first field counts: "1,4"
            ' shows the panel and "0" hides it. An empty setting skips the check, and a
            ' non-numeric first field makes CInt throw, so the catch hides the panel.
            Dim vfshow As Integer = 0
            Try
                Dim ss As String = getSettings("verifyCodeAtLogin", "")
                If ss <> Nothing OrElse ss <> "" Then
                    Dim aryverify As System.Array = ss.Split(",")
                    If CInt(aryverify(0)) = vfshowList.yShow Then
                        vfshow = vfshowList.yShow
                    End If
                End If
            Catch
                vfshow = vfshowList.nShow
            End Try
            If vfshow = vfshowList.yShow Then
                Me.pnlVerifyCode.Visible = True
                ' The client script runs the page validators, then the verification-code check,
                ' and hides the button so it cannot be pressed twice. Pressing Enter in either
                ' text box does the same checks and posts back as if the button had been clicked.
                Me.btnSubmit.Attributes.Add("onclick", "javascript:{if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {if (!onCheckVfCode()){ return false;};this.style.visibility = 'hidden'}}")
                Me.txtUid.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()){if (!onCheckVfCode()){ return false;}else{ __doPostBack('btnSubmit','');}}}") '輸入帳號后按enter鍵  自動提交
                Me.txtPwd.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {if (!onCheckVfCode()){ return false;}else{ __doPostBack('btnSubmit','');}}}") '輸入帳號后按enter鍵  自動提交
            Else
                Me.pnlVerifyCode.Visible = False
                Me.btnSubmit.Attributes.Add("onclick", "javascript:{if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {this.style.visibility = 'hidden'}} ")
                Me.txtUid.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {__doPostBack('btnSubmit','')}}") '輸入帳號后按enter鍵  自動提交
                Me.txtPwd.Attributes.Add("onkeydown", "if(event.keyCode==13){if (typeof(Page_ClientValidate) != 'function' ||  Page_ClientValidate()) {__doPostBack('btnSubmit','')}}") '輸入帳號后按enter鍵  自動提交
            End If

            ' 20130726-ADD-顯示公告資訊列表
            initNoticeList()

            ' 20140702 ADD 新聞
            Dim showNotice As Boolean = True

            ' News is shown unless showNews is "0" or missing; the client call is delayed 50 ms.
            If getSettings("showNews", "0") = "0" Then
                showNotice = False
            End If

            If showNotice = True Then
                innerScript(Me, "setTimeout('showMIndex();',50)", "JavaScript", "showNews", False, 1)
            End If
            ' 20140702 end

            ' 20150714 ADD 是否可以代理
            trChkWorkByReplacer.Visible = False
            ' The option to work on behalf of another user is shown only when canWorkByReplacer is
            ' "1".
            If getSettings("canWorkByReplacer", "0") = "1" Then
                trChkWorkByReplacer.Visible = True
            End If
            ' 20150714 end
        Else
            ' Keeps the OTP textbox display matching the checkbox on each postback.
            If chkOtpAuth.Checked Then
                txtOtpAuth.Style.Item("display") = ""
            Else
                txtOtpAuth.Style.Item("display") = "none"
            End If
        End If
    End Sub

    Protected Sub btnSubmit_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.ServerClick
        Dim sUid As String
        Dim sPwd As String
        Dim sOtpPwd As String
        sUid = txtUid.Text
        sPwd = txtPwd.Text
        sOtpPwd = txtOtpAuth.Text
        submit(sUid, sPwd, txtServerName.Text, txtDB.Text, sOtpPwd)
    End Sub

    ''' <summary>
    ''' Logs in and either redirects, opens the password-change window, or shows an error. Every
    ''' early exit after a successful login first ends the new server session so no connection is
    ''' left open.
    ''' </summary>
    Private Sub submit(ByVal sUid As String, ByVal sPwd As String, Optional ByVal sServer As String = "", Optional ByVal DB As String = "", Optional ByVal sOtpPwd As String = "")
        Dim bLogin As Boolean
        Dim bOTP_Auth As Boolean
        Dim bChgPwd As Boolean
        ' An empty user id is rejected before any server call.
        If sUid = "" Then
            doError(S00023 + S00022)
            Exit Sub
        End If
        Dim oAgent As ESSa10.ESAgent = New ESSa10.ESAgentClass
        Dim nPwdErr As Integer
        Dim retVal As String
        Dim sclientip As String
        Dim sclientnm As String
        Dim edition As Short
        Dim connstate As ESCommon.CESType_ConnState = Nothing
        Dim loginstate As ESCommon.CESType_LoginState = Nothing
        Dim version As String = GetReg("version")
        bChgPwd = False
        sclientnm = Request.UserHostName
        sclientip = GetIp(Request.UserHostAddress, sclientnm)
        ' The failed-attempt count starts at 0 because a missing session value converts to 0. It
        ' is sent to the login call and raised after each ordinary failure below.
        nPwdErr = CType(Session("iErrPwdTimes"), Integer)
        ' Besides the result, the call returns values through its ByRef arguments: the connection
        ' and login state, whether the password must be changed, and whether this user needs OTP.
        bLogin = oAgent.login(sServer, getSettings("Port", "7777"), DB, sUid, sPwd, connstate, loginstate, bChgPwd, ESCommon.CESEnum_AppNo.ESAGENT, version, 0, bOTP_Auth, Nothing, sclientip, sclientnm, nPwdErr, False, "", False)

        If bLogin = True Then
            thisConn.m_state = connstate
            thisConn.m_login = loginstate
            edition = loginstate.edition
            ' 20100520
            If edition = ESCommon.CESEnum_Edition.Standard Then
                If thisConn.m_state.sesId <> "" Then
                    logout(Me)
                    Me.Session.Abandon()
                End If
                doError()
                Exit Sub
            End If
            Dim oHome As ESSa10.ESHome = New ESSa10.ESHomeClass
            oHome.conn(thisConn.m_state)

            ' OTP is checked only when the server option and the user flag are both true. A
            ' missing code ends the session and ticks the checkbox so the code field is shown for
            ' the next try.
            If oHome.useOTPAuth And bOTP_Auth Then
                Dim cfgFullPath As String
                Dim pError As Short
                ' The OTP library is given the application's bin folder as its configuration path.
                cfgFullPath = Me.Server.MapPath(".") + "\bin"
                If Not chkOtpAuth.Checked Or sOtpPwd = "" Then
                    If thisConn.m_state.sesId <> "" Then
                        TerminateSession(thisConn)
                    End If
                    doError(S00023 + S00636)
                    chkOtpAuth.Checked = True
                    txtOtpAuth.Style.Item("display") = ""
                    Exit Sub
                Else
                    pError = OtpAuth(sUid, sOtpPwd, cfgFullPath)
                    If pError <> 0 Then '有錯誤
                        If thisConn.m_state.sesId <> "" Then
                            TerminateSession(thisConn)
                        End If
                        ' The nonzero OTP result is put into message S00637 so the user sees the
                        ' code.
                        doError(S00023 & rmFunc(S00637, CStr(pError)))
                        Exit Sub
                    End If
                End If
            End If

            oHome = Nothing
            ' By default the top window goes to the main frameset after login.
            Dim jumpUrl As String = "window.top.location.href='main/frameset.aspx'"
            Dim blnJump As Boolean = False
            ' 20150714 Add
            If chkWorkByReplacer.Checked = True Then '可以代理
                ' GetAgentUsers returns comma-separated entries with pipe-separated fields, and
                ' the third field is compared with "1". The first entry whose third field is not
                ' "1" sends the user to selectReplacer.aspx. For example, "a|x|1,b|y|0" stops at
                ' the second entry. When this happens, login is told Not blnJump, that is False.
                Dim sReplacerList As String = GetAgentUsers(thisConn)   '檢查是否可能被代理
                If sReplacerList.Length > 0 Then
                    Dim arrReplacerList As Object = sReplacerList.Split(",")
                    For i As Integer = 0 To UBound(arrReplacerList)
                        Dim b As Boolean = IIf(Split(arrReplacerList(i), "|")(2) = "1", True, False)
                        If b = False Then
                            jumpUrl = "window.top.location.href='main/selectReplacer.aspx'"
                            blnJump = True
                            Exit For
                        End If
                    Next
                End If

            End If
            ' 20150714 End

            '20090318 加入 log file 日志
            login(thisConn, Not blnJump, Me, Me.Page.Server.MapPath("~") + "\chart\")

            ' The redirect script runs in the browser, so the cookies saved next still go out with
            ' this response.
            innerScript(Me, jumpUrl, "JavaScript", "showMsgClientScript", False, 0)
            SaveCookie()
        Else
            ' When the password must be changed, the new session's connection is kept in
            ' Session("conn") for chgPwd.aspx, and the user id is URL-encoded with ' changed to
            ' %27 so it cannot end the JavaScript string.
            If bChgPwd Then
                txtPwd.Text = ""
                doError(S00023 + S00289)
                thisConn.m_state = connstate
                thisConn.m_login = loginstate
                Session("conn") = thisConn
                innerScript(Me, "window.open('sa/chgPwd.aspx?exp=1&login=" + Server.UrlEncode(txtUid.Text).Replace("'", "%27") + "','resetpwd','toolbar=0,location=0,status=0,menubar=0,scrollbars=0,resizable=0,width=400,height=320');", "JavaScript", "chkpwd", False, 1)
            Else
                ' Other failures only raise the attempt counter and show the agent's error text.
                nPwdErr = nPwdErr + 1
                Session("iErrPwdTimes") = nPwdErr
                doError(oAgent.errDescription)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called only after a successful login. Each of the two cookies is written with a one-year
    ''' expiry when it is missing or empty, rewritten when its decoded value differs from the text
    ''' box, and left alone when it already matches.
    ''' </summary>
    Sub SaveCookie()
        If getSettings("saveLogin", "0") = "1" Then
            If Request.Cookies("ESWeb") Is Nothing Then
                GoTo cookie_setting
            End If
            ' The empty Then branch falls through to cookie_setting, so a cookie without a user
            ' name is written fresh.
            If Request.Cookies("ESWeb")("userName") = Nothing Then
            ElseIf Request.Cookies("ESWeb")("userName") <> "" Then
                GoTo cookie_saved
            End If
cookie_setting:
            Response.Cookies("ESWeb")("userName") = Server.UrlEncode(txtUid.Text())
            Response.Cookies("ESWeb").Expires = Now.AddYears(1)
            GoTo next_cookie_process
cookie_saved:
            If Not Me.Server.UrlDecode(Request.Cookies("ESWeb")("userName")).Equals(Me.txtUid.Text) Then
                Response.Cookies("ESWeb")("userName") = Server.UrlEncode(txtUid.Text())
                Response.Cookies("ESWeb").Expires = Now.AddYears(1)
            End If
next_cookie_process:

            If Request.Cookies("ESWebdb") Is Nothing Then
                GoTo cookie_setting2
            End If
            If Request.Cookies("ESWebdb")("db") = Nothing Then
            ElseIf Request.Cookies("ESWebdb")("db") <> "" Then
                GoTo cookie_saved2
            End If
cookie_setting2:
            Response.Cookies("ESWebdb")("db") = Server.UrlEncode(txtDB.Text())
            Response.Cookies("ESWebdb").Expires = Now.AddYears(1)
            GoTo next_cookie_process2
cookie_saved2:
            If Not Me.Server.UrlDecode(Request.Cookies("ESWebdb")("db")).Equals(Me.txtDB.Text) Then
                Response.Cookies("ESWebdb")("db") = Server.UrlEncode(txtDB.Text())
                Response.Cookies("ESWebdb").Expires = Now.AddYears(1)
            End If
        End If
' This label sits outside the saveLogin block, so the OTP choice is saved whenever useOtpAuth is
' "1", even with saveLogin off.
next_cookie_process2:
        If getSettings("useOtpAuth", "0") = "1" Then
            Response.Cookies("ESWebOTP")("OtpAuth") = IIf(chkOtpAuth.Checked, "1", "0")
            Response.Cookies("ESWebOTP").Expires = Now.AddYears(1)
        End If
    End Sub


    ''' <summary>
    ''' An empty message becomes S00023, the generic login error text.
    ''' </summary>
    Private Sub doError(Optional ByVal sError As String = "")
        If sError = "" Then
            sError = S00023
        End If
        If mbLocal = False Then
            Call errDebug(Me, -1, sError, True)
            Call innerScript(Me, "window.history.back();", "JavaScript", "error", False, 1)
        Else
            lblStatus.Text = sError
        End If
    End Sub

    ''' <summary>
    ''' Needs the server connection set up in Page_Load, so it returns at once when no server name
    ''' is configured. It lists at most six notices as links to notice1.aspx.
    ''' </summary>
    Private Sub initNoticeList()
        Dim noticeCount, i As Integer
        Dim thisNotice As ESCore.ESNotice
        Dim oNotices As ESCore.ESNoticeList
        Dim id, TimeStr, DB, Title As String
        Dim sb As New System.Text.StringBuilder
        Dim rcId As String
        '20160316 edit
        Dim serverName As String = Me.txtServerName.Text
        If serverName = String.Empty Then
            Exit Sub
        End If

        oNotices = New ESCore.ESNoticeList
        oNotices.conn(thisConn.m_state)
        '20150729 edit
        If oNotices.GetAll(ESCore.CESType_Notice_Type.notice_module, , "") = True Then
            noticeCount = oNotices.count
        Else
            noticeCount = 0
        End If
        If noticeCount = 0 Then Exit Sub
        sb.Append("<table style='width:100%;'>")
        ' The notice list is read from index 1 to its count.
        For i = 1 To noticeCount
            thisNotice = oNotices.item(i)
            id = thisNotice.Id
            rcId = thisNotice.RcId
            DB = thisNotice.DB
            Title = thisNotice.Title
            ' Titles over 50 characters are cut to 49 plus "...", so a 60-character title becomes
            ' 52 characters.
            If Title.Length > 50 Then
                Title = Title.Substring(0, 49) + "..."
            End If
            TimeStr = CStr(thisNotice.CreTime.Date)
            ' An empty title becomes spaces so the row still has height; other titles are
            ' HTML-encoded before they go into the link.
            If Title.Length = 0 Then
                Title = "&nbsp;&nbsp;&nbsp;&nbsp;"
            Else
                Title = Server.HtmlEncode(Title)
            End If
            'add db
            sb.Append(String.Format("<tr><td  height='10' class='topiccontent'><h4>({4})&nbsp;·<a href='Appfunc/notice1.aspx?id={0}&amp;rcid={1}&amp;DB={2}' target=_blank>{3}</a></h4></td>", UrlParam(id), UrlParam(rcId), UrlParam(DB), Title, Server.HtmlEncode(TimeStr)))
            ' The loop ends after the sixth notice even when there are more.
            If i >= 6 Then Exit For
        Next
        ' pnlNoticeList stays visible only when there are more than six notices, that is, more
        ' than the list shows.
        If noticeCount <= 6 Then pnlNoticeList.Visible = False
        sb.Append("</table>")
        lblNotice.Text = sb.ToString

        pList.Visible = True
    End Sub

    ''' <summary>
    ''' Builds a query value for an HTML attribute: URL-encoding first, with ' changed to %27, then
    ''' HTML-encoding so &amp; and quotes cannot break the href.
    ''' </summary>
    Private Function UrlParam(ByVal value As String) As String
        Return Server.HtmlEncode(Server.UrlEncode(value).Replace("'", "%27"))
    End Function


End Class
