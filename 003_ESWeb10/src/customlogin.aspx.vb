Option Explicit On

Imports System.Collections
Imports privoTiaWeb10

''' <summary>
''' Answers a login post with a JSON reply made of isOk and an optional errMsg. A fresh login
''' authenticates through ESSa10.ESAgent and then hands the connection to ESVbPub.login.
''' </summary>
Public Class RequestUrl_customLogin
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Only doError sets this error state, and Page_Load reads it after submit returns to build the
    ''' reply.
    ''' </summary>
    Private mbHasError As Boolean = False
    Private msErrorDesc As String = ""
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only a non-postback request does any work; a postback writes nothing from this handler.
        If Page.IsPostBack = False Then
            Dim userState As New Hashtable
            Dim iVerify As Integer
            Dim sOP As String
            Dim sUserName As String
            Dim sPwd As String
            Dim sOutMsg As String = "{isOk:false,errNum:-2,errMsg:'error'}"
            ' If the session already holds a connection and the posted uLogin matches the stored
            ' login name (case-insensitive), the connection is reused with no password check.
            ' connCount is bumped, the session entry is rewritten and isOk true is returned. In
            ' any other case the old session is logged out and abandoned before a fresh login.
            If (CType(Me.Session("conn"), Object) Is Nothing = False) Then
                thisConn = CType(Me.Session("conn"), connInfo)

                If CType(Me.Request.Form("uLogin"), Object) Is Nothing = False Then
                    If LCase(Me.Request.Form("uLogin")) = LCase(thisConn.UserLoginName) Then
                        thisConn.connCount += 1
                        Me.Session("conn") = thisConn
                        userState.Add("isOk", True)
                        sOutMsg = publicCls.toJson(userState)
                        Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
                        Response.Write(sOutMsg)
                        Response.Flush()
                        Response.Close()
                        Return
                    End If
                End If
                ESVbPub.logout(Me)
                Me.Session.Abandon()

            End If

            Dim sServer As String
            sUserName = ""
            sPwd = ""
            sOP = ""
            ' sOutMsg is reused below to carry the uDB form value, which submit receives as its
            ' database argument.
            sOutMsg = ""
            iVerify = 1
            If CType(Me.Request.Form("uLogin"), Object) Is Nothing = False Then : sUserName = Me.Request.Form("uLogin") : End If
            If CType(Me.Request.Form("uVerify"), Object) Is Nothing = False Then
                If IsNumeric(Me.Request.Form("uVerify")) Then
                    iVerify = CType(Me.Request.Form("uVerify"), Integer)
                End If
            End If
            ' Not binds looser than =, so every value other than 0 or 1 becomes 1. For example,
            ' uVerify=5 or a non-numeric value gives 1, a full login.
            If (Not iVerify = 0) And Not (iVerify = 1) Then iVerify = 1
            If CType(Me.Request.Form("uPwd"), Object) Is Nothing = False Then : sPwd = Me.Request.Form("uPwd") : End If
            If CType(Me.Request.Form("uDB"), Object) Is Nothing = False Then : sOutMsg = Me.Request.Form("uDB") : End If
            If CType(Me.Request.Form("uOp"), Object) Is Nothing = False Then : sOP = Me.Request.Form("uOp") : End If
            ' The server name comes from settings, not from the request.
            sServer = CStr(publicCls.GetSettings("Server"))

            If mbHasError = False Then
                submit(sUserName, sPwd, iVerify, sServer, sOutMsg, sOP)
            End If

            ' isOk is the inverse of the error flag. errMsg is added only on failure, and falls
            ' back to resource S00023 when no description was set.
            userState.Add("isOk", Not mbHasError)
            If mbHasError = True Then
                If (CType(msErrorDesc, Object) Is Nothing = True) Then msErrorDesc = mRm.GetString("S00023")
                userState.Add("errMsg", msErrorDesc)
            End If
            sOutMsg = publicCls.toJson(userState)
            Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Me.Request.Headers))
            Response.Write(sOutMsg)
            Response.Flush()
            Response.Close()
            Return
        End If
    End Sub

    ''' <summary>
    ''' Runs the agent login and calls ESVbPub.login only if it succeeds for a non-customer edition
    ''' that has not expired. Every rejection goes through doError so that Page_Load reports it.
    ''' </summary>
    Private Sub submit(ByVal sUid As String, ByVal sPwd As String, ByVal iVerify As Integer, Optional ByVal sServer As String = "",
    Optional ByVal sDB As String = "", Optional ByVal sOP As String = "")
        Dim userState As ESCommon.CESType_ConnState
        Dim userLoginState As ESCommon.CESType_LoginState
        Dim iLogin As Integer

        ' Any connection still held in the session is logged out first.
        If CType(Me.Session("conn"), Object) Is Nothing = False Then
            ESVbPub.logout(Me)
        End If
        If sUid = "" Then
            doError(mRm.GetString("S00603"))
            Return
        End If
        Dim m_oAgent As ESSa10.ESAgent = New ESSa10.ESAgentClass
        Dim sAgent As String
        sAgent = ESVbPub.GetReg("version")
        Dim bHasExpired As Boolean = False
        Try
            ' iVerify is already limited to 0 or 1, so iLogin is always set: 0 selects the simple
            ' login and 1 the full login.
            If iVerify = 0 Then
                iLogin = CESEnum_File.CESF_SIMPLE_LOGIN
            End If
            If iVerify = 1 Then
                iLogin = CESEnum_File.CESF_FULL_LOGIN
            End If

            Dim sIpHostName As String = Request.UserHostName
            Dim sIpPhysicalAddress As String = Request.UserHostAddress
            Dim sIp As String = publicCls.GetIp(sIpPhysicalAddress, sIpHostName)

            ' The port defaults to 7777 when the setting is absent. On success the agent fills
            ' userState, userLoginState and bHasExpired. On failure its errDescription is appended
            ' to the generic S00023 text.
            If m_oAgent.login(sServer, CInt(publicCls.GetSettings("Port", "7777")), sDB, sUid, sPwd, userState, userLoginState, bHasExpired, CESEnum_AppNo.ES_SA, sAgent, iLogin, False, Nothing, sIp, sIpHostName) = False Then
                doError(mRm.GetString("S00023") & m_oAgent.errDescription)
                Return
            Else
                thisConn.m_state = userState
                thisConn.m_login = userLoginState
                ' Customer-edition logins are refused. If the server opened a session, it is
                ' logged out and the web session abandoned, and then doError("") reports the
                ' generic message.
                Select Case CShort(userLoginState.edition)
                    Case CShort(ESCommon.CESEnum_edition.ES_CUSTOMER_EDITION)
                        If thisConn.m_state.sesId <> "" Then
                            ESVbPub.logout(Me)
                            Me.Session.Abandon()
                        End If
                        doError("")
                        Return
                    Case Else
                        ' Other editions still fail when the agent flagged expiry, with S00289
                        ' appended to the message.
                        If bHasExpired Then
                            doError(mRm.GetString("S00023") & mRm.GetString("S00289"))
                            Return
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Exceptions go to errWindow.errDebug and end the method before ESVbPub.login runs.
            errWindow.errDebug(Me, CESEnum_SystemError.CESR_sys_err, ex.Message & ex.Source & ex.StackTrace)
            Return
        Finally
            m_oAgent = Nothing
        End Try

        ' This line is reached only after a successful, accepted login. The second argument is
        ' True only when uOp is exactly "login" (case-sensitive), and the chart folder path is
        ' passed with a trailing backslash.
        ESVbPub.login(thisConn, sOP = "login", Me, Me.Page.Server.MapPath("../chart") & "\")
    End Sub

    ''' <summary>
    ''' An empty argument stands for the generic S00023 message, so a caller can flag a failure
    ''' without supplying text.
    ''' </summary>
    Public Sub doError(Optional ByVal sError As String = "")
        mbHasError = True

        If sError = "" Then
            msErrorDesc = mRm.GetString("S00023")
        Else
            msErrorDesc = sError
        End If

    End Sub

    ''' <summary>
    ''' These properties shadow the base members with typed accessors over the current HttpContext.
    ''' </summary>
    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
