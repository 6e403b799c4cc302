' Polls for new messages of the logged-in user and pops them up in the browser. The first load
' records the last check time in session and a poll interval in ViewState; the interval is read
' from settings and held to 60–900 seconds. Each later load calls getMsgNum once more than that
' interval has passed, then resets the time.
Option Explicit On

Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports alrelio.esWeb10
Imports dhRichClient3

Partial Public Class Appfunc_currentMsg
    Inherits ESBasePage

    Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            Response.End()
            Exit Sub
        End If
        If Not IsPostBack Then
            If Session("lastTime") Is Nothing Then
                Session("lastTime") = Now()
            End If
            ViewState("SearchMsgTime") = publicCls.GetSettings("searchMsgTime", 60)
            If ViewState("SearchMsgTime") < 60 Then ViewState("SearchMsgTime") = 60
            If ViewState("SearchMsgTime") > 900 Then ViewState("SearchMsgTime") = 900
        End If
        ' Example: with an interval of 60 and a last check 90 seconds ago, 90 > 60, so messages
        ' are fetched. The time is reset even when getMsgNum exits on an error.
        If DateDiff(DateInterval.Second, CDate(Session("lastTime")), Now) > ViewState("SearchMsgTime") Then
            getMsgNum()
            Session("lastTime") = Now
        End If
    End Sub

    Private Sub getMsgNum()
        Dim lnMsgNum As Integer = 0
        Dim thisEsm As ESCore.ESM = New ESCore.ESMClass
        Dim lsMsgs As String = ""
        thisEsm.connect(thisConn.m_state, Nothing, True)
        lnMsgNum = thisEsm.GetCurrentMsgNum(thisConn.m_state.userId, CDate(Session("lastTime")), lsMsgs)
        If thisEsm.errNumber <> 0 Then
            errWindow.errDebug(Me, CStr(thisEsm.errNumber), thisEsm.errDescription, True)
            thisEsm = Nothing
            Exit Sub
        End If
        thisEsm = Nothing
        ' Text is HTML-encoded first, so the <br> and &nbsp; added afterwards stay markup while
        ' message content does not.
        lsMsgs = HttpUtility.HtmlEncode(lsMsgs).Replace("\", "\\").Replace(vbCrLf, "<br>").Replace(vbLf, "<br>").Replace(" ", "&nbsp;")
        Dim lsErr As String
        ' Only a positive count registers the popmsg script; its title is resource S00311 filled
        ' with the count.
        If lnMsgNum > 0 Then
            lsErr = "popmsg(""" & publicCls.rmFunc(Resources.res.S00311, lnMsgNum.ToString) & """,""" & lsMsgs & """)"
            errWindow.innerScript(Me, lsErr, "JavaScript", "showMsgClientScript", False, 0)
        End If
    End Sub
End Class
