Option Explicit On


Public Class main_Login
    Inherits ESBasePage


    Dim thisstyle As inc.styleInfo

#Region " Web 窗体设计器生成的代码 "
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Starts True and turns False as soon as the request has a referrer; doError reads it to
    ''' choose between showing the message in lblStatus and logging it while stepping the browser
    ''' back.
    ''' </summary>
    Dim mbLocal As Boolean = True
    ''' <summary>
    ''' Set only on the path where a uid query string arrives with a referrer.
    ''' </summary>
    Dim mbUseLDAP As Boolean = False

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面
        Dim sDB As String
        Dim sserver As String
        Dim sURLr As String

        If Not IsPostBack Then

            ' On first load, any connection still held in the session is ended before a new login.
            If Session("conn") IsNot Nothing Then
                logout(Me)
            End If
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If

            sserver = getsettings("Server", "")
            sDB = getsettings("DB", "")

            sURLr = String.Empty
            ' An empty referrer means the page was opened directly; that case falls to the error
            ' at the end while mbLocal stays True, so the message shows in lblStatus.
            If Not Request.UrlReferrer Is Nothing Then
                sURLr = Request.UrlReferrer.AbsoluteUri
            End If
            If Not sURLr = "" Then
                mbLocal = False
                ' uid 是从远程登陆进来的。

                If Not Request.QueryString("uid") Is Nothing Then

                    '从ldap 登陆进来的...
                    mbUseLDAP = True

                    Dim sURLstr As String
                    Dim aURL
                    Dim i As Integer
                    Dim bhaveurl As Boolean = False

                    ' Drops the query string so only the page address is compared; a referrer
                    ' ending in login.aspx?a=1 is matched as ending in login.aspx.
                    If sURLr.IndexOf("?") > 0 Then
                        sURLr = sURLr.Substring(0, sURLr.IndexOf("?"))
                    End If

                    '来源
                    If Not System.Configuration.ConfigurationManager.AppSettings("receivedUrl") Is Nothing AndAlso _
                        System.Configuration.ConfigurationManager.AppSettings("receivedUrl").Length > 0 Then
                        ' receivedUrl holds the allowed referrers separated by "|", and they are
                        ' compared case-insensitively. When the setting is absent or empty,
                        ' bhaveurl stays False and every uid login is rejected.
                        sURLstr = System.Configuration.ConfigurationManager.AppSettings("receivedUrl")
                        aURL = sURLstr.Split("|")
                        For i = 0 To UBound(aURL)
                            If (aURL(i)).ToString.ToLower() = sURLr.ToLower() Then
                                bhaveurl = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not bhaveurl Then
                        doError(mRm.GetString("S00023") & "来源不正确。" & sURLr)
                        Exit Sub
                    End If

                    submit(Request.QueryString("uid"), "", sserver, sDB)

                Else
                    ' doError does not end the request, so submit still runs and repeats the
                    ' empty-user check.
                    If Request.Form("txtUser") Is Nothing OrElse Request.Form("txtUser") = "" Then
                        doError("传入参数不正确。")
                    End If

                    '从远程登陆进来的。
                    If Not Request.Form("txtServer") Is Nothing AndAlso Not Request.Form("txtServer").Trim = "" Then
                        sserver = Request.Form("txtServer").Trim
                    End If
                    If Not Request.Form("txtDB") Is Nothing AndAlso Not Request.Form("txtDB").Trim = "" Then
                        sDB = Request.Form("txtDB").Trim
                    End If


                    ' Server and DB posted in the form replace the configured ones only when they
                    ' are non-blank after trimming.
                    submit(Request.Form("txtUser"), Request.Form("txtPwd"), sserver, sDB)
                End If
            Else
                doError("传入参数不正确。")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Logs in through ESAgent on the configured port (7777 by default) for the query application,
    ''' and on success copies the connection and login state into thisConn. An edition of 1 is
    ''' refused: any opened session is logged out and abandoned, and the default message is shown.
    ''' Otherwise the user is either sent to change an expired password, or redirected to the frame
    ''' set or the replacer selection and registered through login.
    ''' </summary>
    Public Sub submit(ByVal sUid As String, ByVal sPwd As String, Optional ByVal sServer As String = "", Optional ByVal DB As String = "")
        Dim bresetpwd As Boolean


        If sUid = "" Then
            doError(mRm.GetString("S00023") & mRm.GetString("S00022"))
            Exit Sub
        End If

        Dim strClientComputer As String
        Dim strClientIP As String
        Dim AgentLogin As ESSa10.ESAgent
        Dim strVersion As String
        Dim conState As ESCommon.CESType_ConnState
        Dim logState As ESCommon.CESType_LoginState
        Dim nResult As Short

        strClientComputer = Request.UserHostName
        strClientIP = getIp(Request.UserHostAddress, strClientComputer)

        AgentLogin = New ESSa10.ESAgent
        strVersion = GetReg("version")


        If AgentLogin.login(sServer, getsettings("Port", "7777"), DB, sUid, sPwd,
                            conState, logState, bresetpwd,
                            ESCommon.CESEnum_AppNo.ES_AppNo_Query,
                            strVersion, 0, False, Nothing, strClientIP,
                            strClientComputer, -1, False, "", False) = False Then

            doError(mRm.GetString("S00023") & AgentLogin.errDescription)
            Exit Sub
        End If

        thisConn.m_state = conState
        thisConn.m_login = logState

        nResult = logState.edition

        Select Case nResult
            Case 1
                If thisConn.m_state.sesId <> "" Then
                    logout(Me)
                    Session.Abandon()
                End If
                doError("")
            Case Else
                ' bresetpwd, like conState and logState, gets its value only from the login call.
                If bresetpwd Then
                    doError(mRm.GetString("S00023") & mRm.GetString("S00289"))

                    ' On this path the connection is put in session directly and the login call
                    ' below is never reached; the script opens the password-change page with
                    ' exp=1.
                    Session("conn") = thisConn

                    innerScript(Me, "window.open('../sa/chgPwd.aspx?exp=1','resetpwd','toolbar=0,location=0,status=0,menubar=0,scrollbars=0,resizable=0,width=400,height=320');", "JavaScript", "chkpwd", False, 1)
                    Exit Sub
                End If

                '选择以其他身份登录：
                Dim gotoFrameSetPage As String
                gotoFrameSetPage = "window.top.location.href='frameset.aspx'"
                Dim bWorkByReplacer As Boolean = False

                ' The replacer page is chosen only when the box is ticked and GetAgentUsers
                ' returns a non-empty list; otherwise the user goes straight to frameset.aspx.
                If Not Request.Form("chkWorkByReplacer") Is Nothing AndAlso Request.Form("chkWorkByReplacer") = "on" Then
                    Dim strAgentUsers As String
                    strAgentUsers = GetAgentUsers(thisConn)
                    If strAgentUsers.Length > 0 Then
                        gotoFrameSetPage = "window.top.location.href='selectReplacer.aspx'"
                        bWorkByReplacer = True
                    End If
                End If
                ' The redirect script is registered before login runs, and login receives the
                ' chart folder path with a trailing backslash.
                innerScript(Me, gotoFrameSetPage, "JavaScript", "showMsgClientScript", False, 0)
                '如果是代理登录,则不再续签
                login(thisConn, Not bWorkByReplacer, Me, Page.Server.MapPath("../chart") & "\")
        End Select

    End Sub


    ''' <summary>
    ''' An empty message becomes string S00023. doError never stops the request itself, so callers
    ''' exit after calling it.
    ''' </summary>
    Sub doError(Optional ByVal sError As String = "")
        '设置错误提示并退出网页

        If sError = "" Then sError = mRm.GetString("S00023")
        If mbLocal = False Then
            errDebug(Me, "-1", sError, True)
            innerScript(Me, "window.history.back();", "JavaScript", "error", False, 1)
        Else
            lblStatus.Text = sError
        End If
    End Sub

End Class
