' Answers a client's request for an Excel import with one JSON object. The object holds the
' encrypted template XML, the encrypted record XML, the report name, a compact date and the
' filler's name. With sFlag "Q" the book is rebuilt from data stored in the session, and a freshly
' loaded template is kept as the old template. Otherwise a new book is built for case sRcid. Every
' reply written here carries the xh-id header taken from the request headers.
Imports ESBasic.Helper
Imports System.Xml
Imports System.Collections
Imports ESCommon

Partial Public Class ImportExcel
    Inherits ESWeb10.ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Private mhBookDatas As Hashtable
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim re As New Hashtable
        Dim jss As String = "{isOk:false,errNum:-2,errMsg:'error'}"

        ' Without a session connection, nothing else can be loaded, so the failure goes back as
        ' JSON with errNum -2 and the request ends at once.
        If Session("conn") Is Nothing Then
            re.Add("isOk", False)
            re.Add("errNum", -2)
            re.Add("errMsg", mRm.GetString("S00272")) '服务器与客户端连接已断开,导入报表失败
            jss = publicCls.toJson(re, False)
            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
            Response.Write(jss)
            Response.Flush()
            Response.Close()
            Exit Sub
        End If
        Dim sCaseId As String = Request.Item("sRcid").Trim
        Dim sRtid As String = Request.Item("sRtId").Trim
        Dim sFlag As String = Request.Item("sFlag").Trim
        Dim sKK As String = Request.Item("sKK").Trim

        ' A record import (any flag other than "Q") needs a case id; without one the request ends
        ' with an empty body, not a JSON error.
        If sFlag <> "Q" And sCaseId = "" Then Exit Sub  '导入记录,如果服务器没有案例编号,则错误
        '如果是记录导入,则从session中加载文件
        Dim oBook As BaseBook
        Dim oWebBook As New WebBook(thisConn, thisConn.conn)

        Dim oTpRoot As Xml.XmlElement

        If sFlag = "Q" Then
            Dim hBookDatas As Hashtable = CType(Session("bookDatas"), Hashtable)
            ' The template is loaded fresh first so that its root can be kept. The book restored
            ' from the session just below replaces oBook, and the fresh root is attached to it as
            ' moTpRootOld.
            oBook = oWebBook.NewBook(New BookProp(False, sRtid, "", ""), 0, "", "", Nothing)
            If Not oBook Is Nothing Then oTpRoot = oBook.moTpRoot
            ' The book data comes from the session hashtable "bookDatas", keyed by the
            ' client-supplied sKK.
            oBook = oWebBook.loadFromSession(hBookDatas(sKK))
            If Not oBook Is Nothing Then oBook.moTpRootOld = oTpRoot
        Else
            oBook = oWebBook.NewBook(New BookProp(False, sRtid, sCaseId, ""), 0, "", "", Nothing)
        End If
        ' The error is checked only after both load paths, so a failure in NewBook or
        ' loadFromSession gives the same JSON error shape with errDesc and errNum.
        If oWebBook.errNumber <> 0 Then
            '错误提示窗
            errWindow.errDebug(Me, oWebBook.errNumber, oWebBook.errDesc, True)
            re.Add("isOk", False)
            re.Add("errDesc", oWebBook.errDesc)
            re.Add("errNum", oWebBook.errNumber)
            jss = publicCls.toJson(re, False)
            Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
            Response.Write(jss)
            Response.Flush()
            Response.Close()
            oWebBook = Nothing
            Exit Sub
        End If

        Dim oCal As New ESCal10.Calculator
        ' Both templates and the record XML are encrypted with Calculator.EncryptMessage, using
        ' one fixed key string for templates and another for records.
        Dim sTpSpec As String = oCal.EncryptMessage(oBook.moTpRoot.OuterXml, "TEMPLATE_KEY_PLACEHOLDER")

        '获取新表数据
        Dim sRcSpec As String = oCal.EncryptMessage(oBook.makeRcXml(Nothing, True, False, False, False, -1, Nothing, False, -1, Nothing), "RECORD_KEY_PLACEHOLDER")

        Dim sTpSpecOld As String
        ' When no old template was attached (every non-"Q" request, or a "Q" request whose fresh
        ' template failed to load), the current template is sent as the old one as well.
        If oBook.moTpRootOld Is Nothing Then
            sTpSpecOld = oCal.EncryptMessage(oBook.moTpRoot.OuterXml, "TEMPLATE_KEY_PLACEHOLDER")
        Else
            sTpSpecOld = oCal.EncryptMessage(oBook.moTpRootOld.OuterXml, "TEMPLATE_KEY_PLACEHOLDER")
        End If

        oCal = Nothing

        Dim sName As String
        '日期,操作者
        Dim sDate As String
        Dim sFilter As String
        Dim rs As New ESCore.ESRepCase
        rs.connect(thisConn.m_state)
        rs.GetOne(sCaseId)
        sName = IIf(oBook.BookProp.RtName = Nothing, "", oBook.BookProp.RtName)
        ' DateValue gives a Date, and Replace turns it into text using the current culture, so
        ' dashes are stripped only if that culture's short date uses them.
        sDate = Replace(DateValue(rs.fillDate), "-", "")
        sFilter = rs.FillUser

        ' A session-restored import has no stored case to date it, so the date is today and the
        ' filler is the logged-in user. These override whatever GetOne returned for the possibly
        ' empty case id.
        If sFlag = "Q" Then
            sDate = Replace(DateValue(Today), "-", "")
            sFilter = thisConn.m_login.userName
        End If

        re.Add("isOk", True)
        re.Add("tpspec", sTpSpecOld)
        re.Add("rcspec", sRcSpec)
        re.Add("tpspecold", sTpSpecOld)
        re.Add("sName", sName)
        re.Add("sDate", sDate)
        ''记录集返回过滤条件应该为空串,用户名过滤码应为空串
        If sFilter <> "" Then
            re.Add("sFilter", sFilter)
        End If

        jss = publicCls.toJson(re, False)
        Me.Response.AppendHeader("xh-id", inc.mainfunc.getXHID(Request.Headers))
        Response.Write(jss)
        Response.Flush()
        Response.Close()
        Exit Sub

       
    End Sub

End Class
