Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Text  
Imports ESSA10
Imports ESCOMMON.CESType_state

Imports System
Imports System.Web.Security.FormsAuthentication

Public Class Main_FrameSet
    Inherits ESBasePage

    Public a As String = ""

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' On the first request only, a is set to a greeting built from resource S00502 and the current
    ''' user name; AgentLogin may replace it before the page binds.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then

            a = publicCls.rmFunc(mRm.GetString("S00502"), thisConn.m_state.userName)

            ' The conid value must be present, numeric and above zero before anything else
            ' happens; otherwise the page keeps the normal user's identity and greeting.
            If Not Request.QueryString("conid") Is Nothing AndAlso IsNumeric(Request.QueryString("conid")) AndAlso CDbl(Request.QueryString("conid")) > 0 Then
                AgentLogin(CInt(Request.QueryString("conid")))
            End If

            ' Binding waits until a is final, so the markup shows the agent banner whenever the
            ' identity switch succeeded.
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Loads the user with Id uid, registers the current session as acting on that user's behalf,
    ''' and then swaps identities in thisConn: the logged-in user becomes the agent and replacer,
    ''' and uid becomes the current user with that user's roles.
    ''' </summary>
    Private Sub AgentLogin(ByVal uid As Integer)
        Dim errmsg As String = ""
        Dim theUser As ESSa10.ESUser

        theUser = New ESSa10.ESUser
        theUser.conn(thisConn.m_state)

        If theUser.GetOne(1, uid, Nothing, False, False, False, False) Then

            Dim objSessions As ESSa10.ESSessions
            objSessions = New ESSa10.ESSessions
            Call objSessions.conn(thisConn.m_state)
            ' If OnBehalf fails, the method returns before thisConn is touched and writes no log
            ' entry, so the original identity stays in place.
            If Not objSessions.OnBehalf(thisConn.m_state.sesId, uid) Then
                errWindow.errDebug(Me, objSessions.errNumber, objSessions.errDescription, True)
                Return
            End If

            thisConn.m_state.userId = theUser.Id
            thisConn.m_state.userName = theUser.Name
            ' The agent fields must be copied from m_login before userId and userName are
            ' overwritten below, or the original user's identity is lost.
            thisConn.m_login.agentId = thisConn.m_login.userId
            thisConn.m_login.agentName = thisConn.m_login.userName
            thisConn.m_login.userId = theUser.Id
            thisConn.m_login.userName = theUser.Name
            thisConn.m_login.userLogin = theUser.login
            thisConn.m_login.workAsAgent = -1
            thisConn.m_login.isAdmin = theUser.isAdministrator
            thisConn.m_login.isDeptAdmin = theUser.isDeptAdmin
            thisConn.m_login.isDesigner = theUser.isDesigner
            thisConn.m_login.isNoticeAdmin = theUser.isNoticeAdmin
            thisConn.m_login.isProcessAdmin = theUser.isProcAdmin

            thisConn.workByReplacer = True
            thisConn.replacerId = thisConn.m_login.agentId
            thisConn.replacerName = thisConn.m_login.agentName

            errmsg = publicCls.rmFunc(mRm.GetString("S00501"), thisConn.replacerName, thisConn.m_state.userName)
            ' The changed thisConn is written back to the session so later pages run as the new
            ' user, with the replacer fields set.
            Session("conn") = thisConn

            a = mRm.GetString("S00026") + " -- " + publicCls.rmFunc(mRm.GetString("S00504"), thisConn.replacerName, thisConn.m_state.userName)

        Else
            ' A failed user lookup produces a message only when a session connection exists.
            If Not Session("conn") Is Nothing Then
                errmsg = mRm.GetString("S00020")
            End If
        End If
        ' A log entry is written both after a successful switch (the S00501 text) and after a
        ' failed lookup.
        If errmsg <> "" Then
            ESVbPub.AddLog(thisConn, mRm.GetString("S00290") + " - " + mRm.GetString("S00020"), errmsg)
        End If
        theUser = Nothing
    End Sub

End Class
