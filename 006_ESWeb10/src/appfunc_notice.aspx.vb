' Builds an HTML table of notices on the first request only: it finds a database server name in
' application settings, falls back to a machine-wide registry value, connects to that server and
' writes each notice as a dated link into lblNotice. If no server name turns up, or the notice
' query fails or returns nothing, the page is left as it was.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class Appfunc_noticeList
  Inherits ESWeb10.ESBasePage

  Protected Sub Page_Load1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Binding runs before the postback check, so it happens on every request, including postbacks.
    Me.Page.DataBind()
    If IsPostBack Then
      Exit Sub
    End If

    ' The setting defaults to "", so an empty string means the server is not configured and the
    ' registry is tried next.
    Dim sSvr As String = CStr(publicCls.GetSettings("Server", ""))
    If sSvr = "" Then
      Dim regkey As Microsoft.Win32.RegistryKey
      Try
        ' The key is opened read-only; when it is absent, OpenSubKey returns Nothing and the
        ' lookup is skipped.
        regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cynoren\Excel Server", False)

        If Not regkey Is Nothing Then
          sSvr = CStr(regkey.GetValue("DBServer"))
          regkey.Close()
        End If
        regkey = Nothing
      Catch ex As System.Exception
        ' A registry error is reported with code -121, and sSvr stays empty, so the next check
        ' ends the load.
        errWindow.errDebug(Me, CStr(-121), ex.Message, True)
      End Try
    End If

    If sSvr = String.Empty Then
      Exit Sub
    End If

    initNoticeList(sSvr)
  End Sub

  Private Sub initNoticeList(ByVal sSvr As String)
    Dim oNoticeList As ESCore.ESNoticeList = New ESCore.ESNoticeList
    Dim oNotice As ESCore.ESNotice
    Dim j As Integer
    Dim icount As Integer

    Dim sNid, sRcid, sDB, sEventDate, sTitle As String
    Dim sHtm As New System.Text.StringBuilder
    Dim oConn As connInfo

    ' The port defaults to "7777" when the setting is missing; the resulting connection state is
    ' then handed to the notice list.
    ESVbPub.GetThisConn(oConn, sSvr, CStr(publicCls.GetSettings("Port", "7777")), "")

    oNoticeList.conn(oConn.m_state)

    If Not oNoticeList.GetAll(1, -1, "") Then
      Exit Sub
    End If

    icount = oNoticeList.Count()
    If icount = 0 Then
      Exit Sub
    End If

    sHtm.Append("<table>")
    ' Items are indexed from 1 through Count.
    For j = 1 To icount
      oNotice = oNoticeList.item(CType(j, Object))
      With oNotice
        sNid = Server.UrlEncode(CStr(.Id))
        sRcid = Server.UrlEncode(CStr(.RcId))
        sDB = Server.UrlEncode(CStr(.DB))
        ' The title is cut to 50 characters before HTML encoding, so the cut never splits an
        ' encoded entity.
        sTitle = Server.HtmlEncode(Left(.Title, 50))
        sEventDate = Server.HtmlEncode(CStr(.CreTime.Date))
      End With
      ' An empty title becomes a non-breaking space so the link still has visible, clickable
      ' content.
      If sTitle.Length = 0 Then
        sTitle = "&nbsp;"
      End If
      ' Id, RcId and DB are URL-encoded into the notice1.aspx query string, and the encoded date
      ' is shown in parentheses before the title.
      sHtm.Append(String.Format("<tr><td  height='10' class='topiccontent'><h4>({4})&nbsp;·<a href='Appfunc/notice1.aspx?id={0}&rcid={1}&DB={2}' target=_blank>{3}</a></h4></td>", _
        sNid, sRcid, sDB, sTitle, sEventDate))
    Next
    ' The fallback panel is hidden and pList is shown only once the table is complete.
    pnlNoticeList.Visible = False
    sHtm.Append("</table>")
    lblNotice.Text = sHtm.ToString
    pList.Visible = True
  End Sub

End Class
