Imports ESMail
Imports ESCore.ESUtility
Imports ESCommon
Imports System.Configuration

Public Class externalLink_preMain
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If IsPostBack = False Then
            ' The referrer check runs before any query string is read, so a request that does not
            ' come from an allowed main page stops here with an error.
            If GetUrl() = False Then Call doError(mRm.GetString("S00023") & mRm.GetString("S00602")) : Exit Sub
            Dim sLogin As String = ""
            Dim sDB As String = ""
            Dim iVerify As Integer = 1
            Dim sPwd As String = ""
            Dim sOP As String = ""
            Dim sRepName As String = ""

            Dim sWiId As String = ""
            Dim sRcId As String = ""

            If Request.QueryString("login") IsNot Nothing Then sLogin = Server.UrlDecode(Request.QueryString("login").Trim)

            If Request.QueryString("DB") IsNot Nothing Then sDB = Request.QueryString("DB")
            ' When the query string has no DB value or an empty one, the database falls back to
            ' the configured DB setting, or to ESApp1.
            If sDB.Length = 0 Then sDB = publicCls.GetSettings("DB", "ESApp1")

            If Request.QueryString("Verify") IsNot Nothing Then
                If IsNumeric(Request.QueryString("Verify")) Then iVerify = Request.QueryString("Verify")
            End If
            ' Verify may only be 0 or 1; a missing, non-numeric or other value such as 7 ends up
            ' as 1.
            If iVerify <> 0 And iVerify <> 1 Then iVerify = 1

            If Request.QueryString("pwd") IsNot Nothing Then sPwd = Request.QueryString("pwd")

            If Request.QueryString("op") IsNot Nothing Then sOP = Request.QueryString("op").Trim.ToLower
            If Request.QueryString("RepName") IsNot Nothing Then sRepName = Server.UrlDecode(Request.QueryString("RepName").Trim)

            If Request.QueryString("WiId") IsNot Nothing Then sWiId = Request.QueryString("WiId")
            If Request.QueryString("RcId") IsNot Nothing Then sRcId = Request.QueryString("RcId")

            Dim iMaxpagesize As Integer
            ' A PageSize that does not parse leaves iMaxpagesize at 0, and that value is what the
            ' dowilist branch stores.
            If Request.QueryString("PageSize") IsNot Nothing Then Integer.TryParse(Request.QueryString("PageSize"), iMaxpagesize)

            Dim _Server As String = publicCls.GetSettings("Server", "")
            Dim _Port As String = publicCls.GetSettings("Port", "7777")

            Dim conn As connInfo
            ' Every lookup branch below opens its object with conn.m_state, so the connection is
            ' resolved once here from the server, port and database.
            ESVbPub.GetThisConn(conn, _Server, _Port, sDB)

            If sOP = "newcase" Then
                If sRepName = "" Then Call doError(mRm.GetString("S00599")) : Exit Sub
                Dim rep As ESCore.ESTmp = New ESCore.ESTmp
                rep.conn(conn.m_state)
                ' The template is looked up by name, and its rtId is passed to the page through
                ' hidrtid.
                If rep.GetOne(sRepName, 2) = False Then Call doError(rep.errDescription) : rep = Nothing : Exit Sub
                If rep Is Nothing Then Call doError(publicCls.rmFunc(mRm.GetString("S00611"), New String() {sRepName})) : Exit Sub
                hidrtid.Value = rep.rtId
                rep = Nothing

            ElseIf sOP = "dowi" Or sOP = "readwi" Then
                If sWiId = "" Then Call doError(mRm.GetString("S00600")) : Exit Sub
                Dim wi As ESCore.ESWorkItem = New ESCore.ESWorkItem
                wi.connect(conn.m_state)
                ' The work item supplies both the case id and the template id. Only dowi sets the
                ' dowi session flag, so readwi opens the same item without it.
                If wi.GetOne(sWiId, Nothing) = False Then Call doError(wi.errDescription) : wi = Nothing : Exit Sub

                hidrcid.Value = wi.RcId
                hidrtid.Value = wi.rtId
                If sOP = "dowi" Then Session("dowi") = True
                hidwiid.Value = sWiId
                wi = Nothing

            ElseIf sOP = "readcase" Then
                If sRcId = "" Then Call doError(mRm.GetString("S00601")) : Exit Sub
                hidrcid.Value = sRcId
                Dim failrslt As String, myCase As ESCore.ESRepCase = New ESCore.ESRepCase
                myCase.connect(conn.m_state)
                ' checkState fills failrslt with the value that is stored as the template id for
                ' the case.
                If myCase.checkState(sRcId, Nothing, failrslt) = False Then Call doError(myCase.errDescription) : myCase = Nothing : Exit Sub
                hidrtid.Value = failrslt
                myCase = Nothing

            ElseIf sOP = "login" Then
            ElseIf sOP.ToLower = "dowilist" Then
                ' The dowilist op needs no lookup and only carries the requested page size in the
                ' session.
                Session("iPageSize") = iMaxpagesize
            Else
                ' An empty op and an unknown op get different messages, and both stop the page
                ' before any hidden field is filled.
                If sOP.Length = 0 Then Call doError(mRm.GetString("S00609"))
                If sOP.Length > 0 Then Call doError(mRm.GetString("S00610") + sOP)
                Exit Sub
            End If

            ' The hidden fields are filled only after a branch has succeeded, and they carry the
            ' login values to the client script registered below.
            hidUserLogin.Value = sLogin
            hidPwd.Value = sPwd
            hidVerify.Value = iVerify
            hidDB.Value = sDB
            hidOP.Value = sOP

            Dim sScript As String = "GetparmsLogin();"
            errWindow.innerScript(Me, sScript, "JavaScript", "login", True, 1)

            Page.DataBind()
        Else
            ' A postback is not processed here and only sends the browser back a page.
            Dim sScript As String = "window.history.back();"
            errWindow.innerScript(Me, sScript, "JavaScript", "back", True, 0)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the referrer, without its query part, matches one of the
    ''' pipe-separated RequestMainURL entries, ignoring case. With no referrer, the function ends
    ''' without a Return and gives the default False.
    ''' </summary>
    Private Function GetUrl() As Boolean

        Dim sRefer As String = ""
        If Request.UrlReferrer IsNot Nothing Then sRefer = Request.UrlReferrer.AbsoluteUri
        If sRefer <> "" Then
            Dim bInMain As Boolean = False
            Dim sMainUrlList As String
            If ConfigurationManager.AppSettings.Item("RequestMainURL") IsNot Nothing Then
                If ConfigurationManager.AppSettings.Item("RequestMainURL").Length > 0 Then
                    sMainUrlList = ConfigurationManager.AppSettings.Item("RequestMainURL")
                    Dim MainUrlList = sMainUrlList.Split("|"c)
                    ' A referrer ending in ?a=1 is compared without that part, so query values
                    ' never affect the match.
                    If sRefer.IndexOf("?") > 0 Then sRefer = sRefer.Substring(0, sRefer.IndexOf("?"))
                    For i As Integer = 0 To UBound(MainUrlList)
                        If MainUrlList(i).ToString.ToLower = sRefer.ToLower Then bInMain = True : Exit For
                    Next
                End If
            End If
            If Not bInMain Then Return False
            Return True
        End If

    End Function


    Private Sub doError(Optional ByVal sError As String = "")
        ' An empty message is replaced by the generic S00023 text.
        If sError = "" Then sError = mRm.GetString("S00023")
        errWindow.errDebug(Me, -1, sError, True)
        errWindow.innerScript(Me, "window.history.back();", "JavaScript", "error", False, 1)
    End Sub
End Class
