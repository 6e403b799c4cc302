Option Strict Off
Option Explicit On

Imports ESCore
Imports ESBase
Imports ESEnumerations
Imports System
Imports System.Collections
Imports System.Resources
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.globalization
Imports System.Xml

''' <summary>
''' Runs the save step for one book whose data lives in the session table Session("bookDatas"). On
''' the first request it copies query values into ViewState and fills the header boxes. It then
''' saves at once, saves a temporary work item, sends a work item back, or shows the next-task grid
''' and waits for btnSave. Each successful path ends in case_saveLast, which writes the client
''' script and puts the book data back into the session.
''' </summary>
Public Class Appfunc_preSave
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents btnSave As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtRtId As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTimeDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents PanelTime As System.Web.UI.WebControls.Panel
    Protected WithEvents PanelGen As System.Web.UI.WebControls.Panel
    Protected WithEvents GridUser As System.Web.UI.WebControls.DataGrid
    Protected WithEvents PanelWf As System.Web.UI.WebControls.Panel
    Protected WithEvents hidMbHasNextTask As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Dim moRcXml As New XmlDocument
    Dim thisBookData As BookData
    Dim thisBook As BookProp
    ''' <summary>
    ''' Session table of book data, keyed by the value kept in ViewState("thisBookKey"). It is read
    ''' at Init and written back in case_saveLast.
    ''' </summary>
    Dim mhBookDatas As Hashtable
    Dim m_oEm As New ESCore.ESM
    Dim moTmp As New ESCore.ESTmp
    ''' <summary>
    ''' Set from moTmp.rtName in NewRcInfo.
    ''' </summary>
    Public a_sRptName As String = ""

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Init runs before Load, so mhBookDatas is filled before Page_Load looks up the book, both on
    ''' the first request and on the btnSave postback.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        mhBookDatas = Session.Item("bookDatas")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sRet As String

        ' Without a session connection none of the later calls can work, so an error is shown and
        ' loading stops.
        If Session.Item("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, MyBase.mRm.GetString("S00272"), True)
            Return
        End If

        If Not IsPostBack Then
            ' The key comes only from the first request's query string; keeping it in ViewState
            ' lets the postback find the same book entry.
            Me.ViewState.Item("thisBookKey") = Request.QueryString("k")
        End If

        ' This assumes the key is present in the session table. The BookData object found here is
        ' the one handed back to the session at the end.
        Me.thisBookData = Me.mhBookDatas.Item(Me.ViewState.Item("thisBookKey"))
        Me.thisBook = Me.thisBookData.thisBook

        If Not IsPostBack Then
            If Not MyBase.mRm Is Nothing Then ' set interface text
                Page.DataBind()
            End If
            Me.ViewState.Item("repref") = Request.QueryString("repref")
            Me.ViewState.Item("rcId") = Request.QueryString("rcId")
            If Not Request.QueryString("wiId") Is Nothing Then
                Me.ViewState.Item("wiId") = Request.QueryString("wiId")
            Else
                Me.ViewState.Item("wiId") = ""
            End If

            ' para is the raw query string with "&submit=<value>" removed, so URLs rebuilt from it
            ' in case_saveLast do not repeat the action. Example:
            ' "k=3&submit=btnSaveTempWi&rcId=5" becomes "k=3&rcId=5".
            Me.ViewState.Item("para") = Request.ServerVariables("QUERY_STRING")
            Me.ViewState.Item("para") = Me.ViewState.Item("para").replace("&submit=" + Request.QueryString("submit"), "")

            If Not Request.QueryString("aepUrl") Is Nothing Then
                Me.ViewState.Item("aepUrl") = Request.QueryString("aepUrl")
            Else
                Me.ViewState.Item("aepUrl") = ""
            End If

            If Not Request.QueryString("flag") Is Nothing Then
                Me.ViewState.Item("flag") = Request.QueryString("flag")
            Else
                Me.ViewState.Item("flag") = ""
            End If

            ' moTmp must be connected before setInterface, because NewRcInfo calls moTmp.GetOne
            ' and moTmp.Prop is read just after.
            moTmp.conn(Me.thisConn.m_state, Nothing)
            Me.setInterface()

            ' Kept for case_saveLast, where it decides the loadcase flag and whether the book lock
            ' is kept.
            Me.ViewState.Item("popMsgOnSave") = moTmp.Prop.PromptNext

            ' The submit value picks the mode. For a temporary save or a send-back, the task grid
            ' is hidden and hidMbHasNextTask is set to 0, so getNextWfts returns "" and no
            ' assignments go with the save.
            If Request.QueryString("submit") = "btnSaveTempWi" Then
                Me.PanelWf.Visible = False
                Me.hidMbHasNextTask.Value = 0
                Me.case_saveTempWi()
            ElseIf Request.QueryString("submit") = "btnUntreadWi" Then
                Me.PanelWf.Visible = False
                Me.hidMbHasNextTask.Value = 0
                Me.case_UntreadWi()
            Else
                ' The book is saved without user input only when PopWinOnSave is off and
                ' setInterface hid the task panel. Otherwise the parent is told to show the
                ' dialog, and saving waits for btnSave.
                If Not moTmp.Prop.PopWinOnSave And Not Me.PanelWf.Visible Then
                    Me.case_save()

                Else
                    sRet = sRet & "window.parent.preSaveDialogIsShow();"
                    sRet = sRet & Me.putOffDiv()
                    errWindow.innerScript(Me, sRet, "javascript", "showMsgClientScript", True, 0)

                End If

            End If
        End If
    End Sub
#Region "Customize this case"
    ''' <summary>
    ''' Fills the header through NewRcInfo. For a work item it then asks m_oEm for the next workflow
    ''' tasks as XML and binds one grid row per Task element. The panel is hidden when wiId is
    ''' empty, the XML is blank, or there are no Task elements.
    ''' </summary>
    Sub setInterface()
        Me.NewRcInfo()
        ' Page_Load stores "" when the query had no wiId, so books outside a workflow return here
        ' with the panel hidden.
        If Me.ViewState.Item("wiId") = "" Or Me.ViewState.Item("wiId") Is Nothing Then
            Me.PanelWf.Visible = False
            Return
        End If
        Dim bHasNext As Boolean
        Dim oEx As System.Xml.XmlException

        Dim sWfts As String = ""

        Me.m_oEm.connect(thisConn.m_state, thisConn.conn, True)
        ' sWfts is filled through the ByRef argument with the XML describing the next tasks.
        bHasNext = Me.m_oEm.CheckNextWfts(thisBook.kk, thisBook.RtId, thisBook.RcId, thisBook.piId, thisBook.wftId, sWfts)
        If Not bHasNext Then Err.Raise(Me.m_oEm.errNumber, , Me.m_oEm.errDescription)
        If sWfts.Trim = "" Then
            Me.PanelWf.Visible = False
            Return
        End If
        Dim moXml As New XmlDocument
        ' If the XML will not load, the error is shown with its line position and btnSave is
        ' hidden, so the page cannot save with unknown next tasks.
        Try
            moXml.LoadXml(sWfts)
        Catch oEx
            errWindow.errDebug(Me, oEx.LinePosition, oEx.Message, True)
            Me.btnSave.Visible = False
            Return
        End Try

        Dim rootEle As XmlElement
        rootEle = moXml.DocumentElement()
        ' Only direct Task children of the root element are read.
        Dim NodeList As XmlNodeList = rootEle.SelectNodes("Task")
        Dim iNodeCount, i As Integer
        iNodeCount = NodeList.Count
        If iNodeCount = 0 Then
            Me.PanelWf.Visible = False
            Return
        End If
        Dim dt As New DataTable
        Dim col As DataColumn
        Dim dr As DataRow
        Dim tasknode As XmlElement
        ' Column 0 ("fld0") holds the task Name. GetAttribute yields "" for a missing attribute,
        ' so every column gets a string.
        col = New DataColumn("fld" & CStr(0))
        dt.Columns.Add(col)
        col = New DataColumn("ExceptCom")
        dt.Columns.Add(col)
        col = New DataColumn("Roles")
        dt.Columns.Add(col)
        col = New DataColumn("Depts")
        dt.Columns.Add(col)
        col = New DataColumn("rtId")
        dt.Columns.Add(col)
        col = New DataColumn("tId")
        dt.Columns.Add(col)
        col = New DataColumn("AssignedUsers")
        dt.Columns.Add(col)

        For i = 0 To iNodeCount - 1

            dr = dt.NewRow
            tasknode = NodeList.Item(i)
            dr.Item(0) = tasknode.GetAttribute("Name")
            dr.Item("ExceptCom") = tasknode.GetAttribute("ExceptCom")
            dr.Item("Roles") = tasknode.GetAttribute("Roles")
            dr.Item("Depts") = tasknode.GetAttribute("Depts")
            ' DataTable column lookup by name ignores case when only one column matches, so "RtId"
            ' fills the "rtId" column. Each row gets the current book's RtId.
            dr.Item("RtId") = Me.thisBook.RtId
            dr.Item("tId") = tasknode.GetAttribute("Id")
            dr.Item("AssignedUsers") = tasknode.GetAttribute("AssignedUsers")
            dt.Rows.Add(dr)
        Next

        ' DataBind raises GridUser_ItemDataBound for each row; that handler wires the user picker
        ' and stores the task id that getNextWfts reads back.
        With GridUser
            .Columns(0).HeaderText = MyBase.mRm.GetString("S00048") '流程节点
            .Columns(1).HeaderText = MyBase.mRm.GetString("S00149")
            .HeaderStyle.BackColor = System.Drawing.Color.FromName(CStr(Context.Application.Item("thBgColor")))
            .DataSource = dt
            .DataBind()

            .Attributes.Add("style", "border:1px;border-top:1px #666 solid;border-right:1px #666 solid;border-left:1px #666 solid;width:96%;")


        End With
        ' Tells getNextWfts that the grid holds tasks whose chosen users must be sent with the
        ' save.
        Me.hidMbHasNextTask.Value = 1

    End Sub
    ''' <summary>
    ''' If GetOne fails, the error is shown but the fields are still set from moTmp. The number
    ''' shown is reduced by &amp;H80040000, so &amp;H80040005 appears as 5.
    ''' </summary>
    Sub NewRcInfo()
        If Not Me.moTmp.GetOne(Me.ViewState.Item("repref"), 1) Then
            errWindow.errDebug(Me, moTmp.errNumber - &H80040000, moTmp.errDescription, True)
        End If
        a_sRptName = Me.moTmp.rtName
        txtRtId.Text = Me.moTmp.rtName
        txtUserName.Text = thisConn.m_state.userName
        txtTimeDesc.Text = Today.ToShortDateString
    End Sub

    ''' <summary>
    ''' Postback path taken after the dialog was shown.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.ServerClick
        Me.case_save()
    End Sub

#End Region

#Region " 保存"
    ''' <summary>
    ''' Connects m_oEm, gathers the task assignments from getNextWfts, and calls CaseSave with the
    ''' book's identifiers. updId and savePrompt go to CaseSave and return to the caller by
    ''' reference. Returns False after showing the error.
    ''' </summary>
    Private Function case_saveBook(Optional ByVal saveTempWi As Boolean = False, Optional ByRef updId As String = "", Optional ByRef savePrompt As String = "") As Boolean
        'when success ,return true;otherwise return false;
        Dim sRet As String
        Dim bRet As Boolean = False

        Me.m_oEm.connect(Me.thisConn.m_state, Me.thisConn.conn, True)
        sRet = ""
        Dim sWfts As String
        sWfts = Me.getNextWfts(False)

        If Not Me.m_oEm.CaseSave(thisBook.kk, thisBook.RtId, thisBook.RcId, thisBook.IsNew, thisBook.WiId, thisBook.wftId, thisBook.wftName, saveTempWi, 0, sWfts, Nothing, sRet, False, savePrompt, updId, Nothing) Then
            errWindow.errDebug(Me, m_oEm.errNumber - &H80040000, m_oEm.errDescription, True)
            bRet = False
        Else
            bRet = True
        End If
        Return bRet
    End Function
    Private Sub case_save()
        Dim sScript As String
        Dim strUpdId As String = ""

        Dim savePrompt As String = ""
        ' The waiting overlay is removed in both outcomes; only a successful save goes on to
        ' case_saveLast.
        If Not Me.case_saveBook(, strUpdId, savePrompt) Then
            sScript = Me.putOffDiv()
            errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)
        Else
            sScript = Me.putOffDiv()
            errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)
            case_saveLast(, strUpdId, savePrompt)
        End If
    End Sub
    ''' <summary>
    ''' Same save with saveTempWi set to True. On a False result or an exception it hides the
    ''' waiting overlay, shows the error, registers doCancel() through goBackAtClient, and stops. On
    ''' success it passes only the S00316 text to case_saveLast.
    ''' </summary>
    Private Sub case_saveTempWi()
        Dim strUpdId As String = ""
        Dim savePrompt As String = ""
        Dim sScript As String

        Try
            If Not Me.case_saveBook(True, strUpdId, savePrompt) Then
                sScript = Me.putOffDiv()
                errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)
                Me.goBackAtClient()
                Return
            Else
                sScript = Me.putOffDiv()
                errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)

            End If

        Catch ex As System.Exception
            sScript = Me.putOffDiv()
            errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)

            errWindow.errDebug(Me, -852, ex.Message, True)
            Me.goBackAtClient()
            Return

        End Try

        Me.case_saveLast(MyBase.mRm.GetString("S00316"))
    End Sub
#End Region

    ''' <summary>
    ''' Sends the work item back through BackWorkItem using the book's identifiers, with the same
    ''' failure handling as case_saveTempWi. On success it passes the S00317 text to case_saveLast.
    ''' </summary>
    Private Sub case_UntreadWi()
        Dim bHasNext As Boolean = False
        Dim wiId As String = Me.ViewState.Item("wiId")
        Dim wiNo As String = ""
        Dim sScript As String

        Try
            Me.m_oEm.connect(Me.thisConn.m_state, Me.thisConn.conn, True)
            If Not Me.m_oEm.BackWorkItem(thisBook.WiId, wiNo, thisBook.RcId, thisBook.RtId, thisBook.kk, thisBook.bSaveRetData, Nothing) Then
                sScript = Me.putOffDiv()
                errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)

                errWindow.errDebug(Me, m_oEm.errNumber, m_oEm.errDescription, True)

                Me.goBackAtClient()
                Return
            Else
                sScript = Me.putOffDiv()
                errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)

            End If

        Catch ex As System.Exception
            sScript = Me.putOffDiv()
            errWindow.innerScript(Me, sScript, "javascript", "showMsgClientScript", True, 0)

            errWindow.errDebug(Me, -852, ex.Message, True)
            Me.goBackAtClient()
            Return

        End Try

        Me.case_saveLast(MyBase.mRm.GetString("S00317"))

    End Sub
#Region "保存方案完成 来自saveBook.aspx页面"
    ''' <summary>
    ''' A non-empty savePrompt replaces msg; otherwise an empty msg falls back to S00146. para then
    ''' loses ifBack, wiId and wiNo, and loses repref when Session("repref") is empty. Example:
    ''' "ifBack=1&amp;k=3&amp;wiId=9" becomes "&amp;k=3&amp;wiId=9", then "&amp;k=3", then "k=3"
    ''' once the leading "&amp;" is dropped.
    ''' </summary>
    Sub case_saveLast(Optional ByVal msg As String = "", Optional ByVal updId As String = "", Optional ByVal savePrompt As String = "")
        Dim sScript, para As String
        para = ""
        If savePrompt = "" Then
            If msg = "" Then
                msg = MyBase.mRm.GetString("S00146")
            End If
            msg = msg
        Else
            msg = savePrompt
        End If


        para = Me.ViewState.Item("para")
        para = para.Replace("&ifBack=1", "")
        para = para.Replace("ifBack=1", "")
        para = para.Replace("&wiId=" & Me.ViewState.Item("wiId"), "")
        para = para.Replace("&wiNo=" & Me.ViewState.Item("wiNo"), "")
        If Session.Item("repref") = "" Then
            para = para.Replace("&repref=" & Me.ViewState.Item("repref"), "")
            para = para.Replace("repref=" & Me.ViewState.Item("repref"), "")
        End If


        If Left(para, 1) = "&" Then
            para = Mid(para, 2)
        End If

        ' A missing flag is treated as True.
        If Me.ViewState.Item("popMsgOnSave") Is Nothing Then
            Me.ViewState.Item("popMsgOnSave") = True
        End If
        Dim bLeaveNoBookLock As Boolean
        bLeaveNoBookLock = True
        ' For a new book with the flag on, kk and repref are kept in the session and
        ' bLeaveNoBookLock becomes False. That value is passed to checkInAtLeave at the end.
        If thisBook.IsNew AndAlso CBool(ViewState.Item("popMsgOnSave")) = True Then
            Me.Session.Item("lastKK") = thisBook.kk
            Me.Session.Item("lastRepref") = Me.ViewState.Item("repref")
            bLeaveNoBookLock = False
        End If
        ' OuterLoginState is read once and cleared, so it affects only this save.
        Dim stat As String = Session.Item("OuterLoginState")
        Session.Item("OuterLoginState") = Nothing
        ' The message is HTML-encoded, line breaks become <br> and spaces become &nbsp;. The loop
        ' then collapses runs of breaks, so "a<br><br><br>b" ends as "a<br>b".
        msg = HttpUtility.HtmlEncode(msg).Replace(vbCrLf, "<br>").Replace(" ", "&nbsp;").Replace(vbLf, "<br>").Replace(vbCrLf, "<br>").Replace(Chr(13), "<br>")
        '去掉多余的回车
        While InStr(msg, "<br><br>")
            msg = msg.Replace("<br><br>", "<br>")
        End While

        Dim bLogoutAfterCommit As Boolean = Me.thisBook.bLogoutAfterCommit
        ' After an outer login (state "1") or when the book asks for logout after commit, only
        ' parent.handleSaveOut() is emitted and btnSave is hidden.
        If stat = "1" Or bLogoutAfterCommit Then
            Me.btnSave.Visible = False
            sScript += "parent.handleSaveOut();" & vbCrLf
        Else
            Dim autoRefresh As Boolean = False
            Dim loadcase As String
            ' The URLs go inside double-quoted JavaScript literals, so they are
            ' JavaScript-string-encoded. sAepUrl is the decoded aepUrl plus "?" plus the cleaned
            ' para.
            Dim sAepUrl As String = HttpUtility.JavaScriptStringEncode(Me.Server.UrlDecode(Me.ViewState.Item("aepUrl")) & "?" & para)
            Dim sMainUrl As String = HttpUtility.JavaScriptStringEncode("main.aspx?" & para)
            autoRefresh = publicCls.GetSettings("AutoRefreshWiTreeNode", "") = "1"
            ' There are three cases. An updId from CaseSave gives a three-argument
            ' handleSaveResponse. A new book not saved from saveByXl.aspx gets the print or
            ' main-URL response. Anything else gets a two-argument response.
            If updId <> "" Then

                sScript += "parent.handleSaveResponse(""" & sAepUrl & """,""" & HttpUtility.JavaScriptStringEncode(msg) & """,""" & HttpUtility.JavaScriptStringEncode(updId) & """);" & vbCrLf
            ElseIf thisBookData.thisBook.IsNew And Me.ViewState.Item("aepUrl") <> "saveByXl.aspx" Then
                Dim endoc As New XmlDocument
                ' The template XML is decrypted and its root popprint attribute is converted to
                ' Integer, so the attribute must hold a number.
                endoc.LoadXml(PubWeb.Decrypt(thisBookData.TpXml, CType(0, PubWeb.esSec_op)))
                Dim Tnode As XmlElement = endoc.DocumentElement
                Dim popprint As Integer = Tnode.GetAttribute("popprint")
                Dim canPrintCase As Boolean = Session.Item("canPrintCase")

                ' Printing is offered only when the book allows it and popprint is non-zero.
                ' loadcase is 1 when popMsgOnSave is on, otherwise 0.
                If thisBook.canPrintCase And (popprint <> 0) Then
                    If CBool(ViewState.Item("popMsgOnSave")) Then
                        loadcase = 1
                    Else
                        loadcase = 0
                    End If
                    bLeaveNoBookLock = False
                    msg = msg + "<br>" + MyBase.mRm.GetString("S00148")
                    ' OpenPrint receives, in order: the aep URL, the message, an empty string, the
                    ' main URL, popprint and loadcase.
                    sScript += "parent.OpenPrint(""" & sAepUrl & """,""" & HttpUtility.JavaScriptStringEncode(msg) & """,""""" & ",""" & sMainUrl & """,""" & popprint & """,""" & loadcase & """);" & vbCrLf
                Else
                    msg = msg + "<br>" + MyBase.mRm.GetString("S00148")
                    sScript += "parent.handleSaveResponse(""" & sAepUrl & """,""" & HttpUtility.JavaScriptStringEncode(msg) & """,""""" & ",""" & sMainUrl & """);" & vbCrLf
                End If

            Else
                sScript += "parent.handleSaveResponse(""" & sAepUrl & """,""" & HttpUtility.JavaScriptStringEncode(msg) & """);" & vbCrLf
            End If
        End If

        errWindow.innerScript(Me, sScript, "javascript", "poplist", True, 0)

        ' Writing the BookData back into the table and the session lets later requests see this
        ' save. checkInAtLeave then gets the book key and the lock flag.
        Me.mhBookDatas.Item(Me.ViewState.Item("thisBookKey")) = Me.thisBookData
        Session.Item("bookDatas") = Me.mhBookDatas
        publicCls.checkInAtLeave(Me, Me.ViewState.Item("thisBookKey"), bLeaveNoBookLock, False)

    End Sub
#End Region

    ''' <summary>
    ''' Builds script that hides the parent's notifier and waiting overlay, except when the parent
    ''' page is saveByXl.aspx.
    ''' </summary>
    Private Function putOffDiv() As String
        Dim sScript As String
        sScript += "if(parent==null || parent==undefined) reutrn;"
        sScript += "if(parent.location.href.indexOf('saveByXl.aspx')==-1){"
        sScript += "parent.getNotifier().hide();"
        sScript += "parent.ES.hidWaiting(false);"
        sScript += "}"
        Return sScript

    End Function

    ''' <summary>
    ''' Registers a client call to doCancel(); the error paths use it to leave the page.
    ''' </summary>
    Private Sub goBackAtClient()
        errWindow.innerScript(Me, "doCancel();", "JavaScript", "doCancel", False, 1)
    End Sub

    ''' <summary>
    ''' Returns "" unless hidMbHasNextTask is "1". Otherwise each grid row gives "tId-user" from its
    ''' hidden fields, and f_appItemToList adds it to user with "|" as the separator.
    ''' </summary>
    Private Function getNextWfts(Optional ByVal saveTemp As Boolean = False) As String
        Dim sRet As String
        If Me.hidMbHasNextTask.Value <> "1" Then
            sRet = ""
        Else
            Dim user As String = ""
            Dim i, iItemCount As Integer
            iItemCount = Me.GridUser.Items.Count
            For i = 0 To iItemCount - 1
                inc.pubfunc.f_appItemToList(CType(Me.GridUser.Items(i).FindControl("txtTId"), System.Web.UI.HtmlControls.HtmlInputHidden).Value & "-" & CType(Me.GridUser.Items(i).FindControl("txtUser"), System.Web.UI.HtmlControls.HtmlInputHidden).Value, user, "|")
            Next
            sRet = user
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' Header and footer items have no txtUser control, so they are skipped.
    ''' Session("AssignedUsers") is overwritten for each bound row, so after binding it holds the
    ''' last row's value.
    ''' </summary>
    Private Sub GridUser_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridUser.ItemDataBound
        If e.Item.FindControl("txtUser") Is Nothing Then
            Exit Sub
        End If
        Dim txtUser As System.Web.UI.HtmlControls.HtmlInputHidden
        Dim txtUserName As System.Web.UI.WebControls.TextBox
        txtUser = e.Item.FindControl("txtUser")
        txtUserName = e.Item.FindControl("txtUserName")
        Session.Item("AssignedUsers") = e.Item.DataItem("AssignedUsers")

        Dim sRet As String
        ' The picker receives the client IDs of this row's hidden user field and name box, so the
        ' chosen user lands in the row that getNextWfts reads.
        sRet = "javascript:var a=popUp(""" & txtUser.ClientID & """, """ & txtUserName.ClientID & """,""" & e.Item.DataItem("ExceptCom") & """,""" & e.Item.DataItem("Roles") & """,""" & e.Item.DataItem("Depts") & """,""" & e.Item.DataItem("rtId") & """);"
        CType(e.Item.FindControl("btnSelect"), System.Web.UI.HtmlControls.HtmlInputButton).Attributes.Add("onclick", sRet)

        Dim txtTId As System.Web.UI.HtmlControls.HtmlInputHidden
        txtTId = e.Item.FindControl("txtTId")
        ' The task id stored here is the tId half of each "tId-user" pair.
        If Not txtTId Is Nothing Then txtTId.Value = e.Item.DataItem("tId")
    End Sub

    ''' <summary>
    ''' Drops the page's reference to moTmp when the request ends.
    ''' </summary>
    Private Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        Me.moTmp = Nothing
    End Sub

End Class
