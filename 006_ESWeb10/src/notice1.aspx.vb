' Shows one notice, or hands a record view on to main.aspx. The id, rcId and DB query values
' default to empty strings, and the page stays blank when both id and rcId are empty. The server
' name comes from the "Server" setting, or from the registry when that setting is empty. The
' session connection is reused only when its server and database both match the request. With an
' id and no rcId, the notice's title, date and body are rendered. Otherwise the connection is
' saved to session and control transfers to main.aspx in read-only mode.
Option Explicit On

Imports Microsoft.Win32

Partial Public Class notice1
    Inherits ESBasePage

    ''' <summary>
    ''' Its six characters are compared case-insensitively with the start of the notice content to
    ''' decide whether the body is HTML.
    ''' </summary>
    Private Const sHTMLTag As String = "<html>"

    Public Sub New()
    End Sub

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Page.DataBind()

        If Not Page.IsPostBack Then
            Dim sNoticeId As String = Request.QueryString("id")
            If sNoticeId Is Nothing Then
                sNoticeId = ""
            End If
            Dim sRcId As String = Request.QueryString("rcId")
            If sRcId Is Nothing Then
                sRcId = ""
            End If
            Dim sDBName As String = Request.QueryString("DB")
            If sDBName Is Nothing Then
                sDBName = ""
            End If
            Dim bErrorId, bErrorId2 As Boolean
            ' Nulls were already replaced above, so here only an empty string counts as missing.
            bErrorId = sNoticeId Is Nothing OrElse sNoticeId.Length = 0
            bErrorId2 = sRcId Is Nothing OrElse sRcId.Length = 0

            If bErrorId And bErrorId2 Then
                Return
            End If
            ' If the registry read throws, the error is reported, sNotice stays empty, and the
            ' check below ends the request.
            Dim sNotice As String = CStr(publicCls.GetSettings("Server", ""))
            If sNotice = "" Then
                Try
                    Dim cur_key As RegistryKey
                    cur_key = Registry.LocalMachine.OpenSubKey("SOFTWARE\Cynoren\Excel Server", False)
                    If (Not (cur_key Is Nothing)) Then
                        sNotice = CStr(cur_key.GetValue("DBServer"))
                        cur_key.Close()
                    End If
                    cur_key = Nothing
                Catch e1 As Exception
                    errWindow.errDebug(Me, CStr(-121), e1.Message, True)
                End Try
            End If
            If sNotice = String.Empty Then
                Return
            End If
            ' Example: the session connection uses server "A" and db "X", and the request has
            ' DB=Y, so a new connection is opened instead of reusing the stored one.
            If Session("conn") Is Nothing OrElse Session("conn").m_state.server <> sNotice OrElse Session("conn").m_state.db <> sDBName Then
                ESVbPub.GetThisConn(thisConn, sNotice, CStr(publicCls.GetSettings("Port", "7777")), sDBName)    'new a connection
            Else                  'there has a connection, and db is the same
                thisConn = Session("conn")
            End If
            ' The chart folder under the application root is created when missing, and it becomes
            ' the work directory only if the connection has none yet.
            Dim sDir As String = Page.Server.MapPath("~") & "\chart\"
            If Not My.Computer.FileSystem.DirectoryExists(sDir) Then
                My.Computer.FileSystem.CreateDirectory(sDir)
            End If
            If String.IsNullOrEmpty(thisConn.m_state.workDir) Then
                thisConn.m_state.workDir = sDir
            End If
            ' A local database is set up only for the record path, and only when the connection
            ' has no underlying conn.
            If sRcId.Length > 0 Then
                If thisConn.conn Is Nothing Then
                    localDB.NewDB(thisConn, "")
                End If
            End If
            Dim es As ESCore.ESNotice = New ESCore.ESNoticeClass
            es.conn(thisConn.m_state)
            ' When both id and rcId are given, the record branch below runs and the notice is not
            ' shown.
            If (sNoticeId.Length > 0) And (sRcId.Length = 0) Then
                If es.GetOne(1, sNoticeId) Then
                    ' A negative ValidDates value stops rendering and leaves the labels unset.
                    If es.ValidDates < 0 Then Return
                    lblTitle.Text = es.Title
                    lblSend_Date.Text = CStr(es.CreTime.Date)
                    Dim sContent As String = es.content
                    ' Content starting with "<HTML>" in any case is passed through
                    ' checkHtmlContent. Other content is escaped, so "a<b" becomes "a&lt;b", and
                    ' line breaks become "<br>".
                    If sContent.Length >= sHTMLTag.Length Then
                        If String.Compare(sContent.Substring(0, 6), sHTMLTag, True) = 0 Then
                            lblBody.Text = CStr(publicCls.checkHtmlContent(sContent))
                        Else
                            lblBody.Text = es.content.Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbCrLf, "<br>").Replace(" ", "&nbsp")
                        End If
                    Else
                        lblBody.Text = es.content.Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbCrLf, "<br>").Replace(" ", "&nbsp")
                    End If

                End If
            Else
                ' Saving the connection with this server and db lets a later request for the same
                ' pair reuse it through the check above.
                Session("notice") = sNotice
                thisConn.m_state.server = sNotice
                thisConn.m_state.db = sDBName
                Session("conn") = thisConn
                Server.Transfer(String.Format("main.aspx?repref=&rcId={0}&flag=R&isReadOnly=1", sRcId))
            End If
        End If
    End Sub
End Class
