Imports System
Imports System.Collections
Imports System.Text
Imports System.Resources
Imports System.Web
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports Microsoft.VisualBasic
Imports System.Xml
Imports ESCal10
Imports dhRichClient3
Imports ESWeb10.inc


''' <summary>
''' Creates a new book from the posted template id, first checking in any book already open under
''' the same key. It stores the new book in session and returns its key, encrypted sheet and cell
''' XML, and a presave URL as JSON.
''' </summary>
Public Class newCaseByXl
	Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState

	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
	Private mhBookDatas As Hashtable
	Private m_oBook As WebBook

	Protected ReadOnly Property Profile As System.Web.Profile.DefaultProfile
		Get
			Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
		End Get
	End Property
	Protected ReadOnly Property ApplicationInstance As ASP.global_asax
		Get
			Return CType(Context.ApplicationInstance, ASP.global_asax)
		End Get
	End Property
	''' <summary>
	''' Unlike other pages, mhBookDatas stays Nothing when the session has no "bookDatas", hence the
	''' check before the lookup.
	''' </summary>
	Protected Sub Page_Init1(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
		If Me.Session("bookDatas") IsNot Nothing Then
			mhBookDatas = Me.Session("bookDatas")
		End If
	End Sub
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim mhResult As New Hashtable
		Dim exportUrl As String = "{isOk:false,errNum:-2,errMsg:'error'}"
		Dim tmProcId As String
		Dim FromPara As String
		Dim sk As String
		'repRef为模板代码
		If Me.Session("conn") Is Nothing Then
			mhResult.Add("isOk", False)
			mhResult.Add("errNum", -2)
			mhResult.Add("errMsg", mRm.GetString("S00272"))
			exportUrl = toJson(mhResult, False)
			Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
			Response.Write(exportUrl)
			Response.Flush()
			Response.Close()
			Exit Sub
		End If
		' If a book is already open under key k, it is checked in before a new one is made.
		If Me.Request.QueryString("k").Trim <> "" Then
			If Not mhBookDatas Is Nothing Then
				If mhBookDatas.ContainsKey(Me.Request.QueryString("k").Trim) Then
					'存在旧的，需检入
					checkInAtLeave(Me, Me.Request.QueryString("k").Trim, True, False)
				End If
			End If
		End If

		' An empty TmpID ends the request without a reply body.
		tmProcId = Me.Request.Form("TmpID").Trim
		If tmProcId = "" Then
			Exit Sub
		End If
		m_oBook = New WebBook(thisConn, thisConn.conn)
		Dim moNew As BaseBook = m_oBook.NewBook(New BookProp(False, tmProcId, "", ""), 0, "", "", Nothing)
		' A non-zero errNumber from NewBook is returned to the client as the error.
		If m_oBook.errNumber <> 0 Then
			mhResult.Add("isOk", False)
			mhResult.Add("errNum", m_oBook.errNumber)
			mhResult.Add("errMsg", m_oBook.errDesc)
			exportUrl = toJson(mhResult, False)
			Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
			Response.Write(exportUrl)
			Response.Flush()
			Response.Close()
			Exit Sub
		End If
		' The key k sent back is what later requests, such as preSaveByXl, use to find this book
		' in session.
		sk = moNew.BookProp.kk
		FromPara = moNew.moTpRoot.OuterXml
		Dim oTs As XmlElement = moNew.moTpRoot.SelectSingleNode("ts")
		'保存到session
		SaveBookToSession(Me, moNew)
		Dim oCal As New Calculator
		' The ts node and the makeRcXml output are encrypted with the same key string that
		' preSaveByXl passes to DecryptMessage.
		Dim tsXml As String = oCal.EncryptMessage(oTs.OuterXml, "ENCRYPTION_KEY_PLACEHOLDER")
		Dim FsXml As String = oCal.EncryptMessage(moNew.makeRcXml(Nothing, True, False, False, False, -1, Nothing, False, -1, Nothing), "ENCRYPTION_KEY_PLACEHOLDER")
		oCal = Nothing
		' Tells the client to call presave.aspx with the template id, saveByXl.aspx as the next
		' page and the book's WiId.
		Dim sUrl1 As String = "presave.aspx?repref=" & tmProcId & "&aepUrl=saveByXl.aspx&wiId=" & moNew.BookProp.WiId
		mhResult.Add("isOk", True)
		mhResult.Add("k", sk)
		mhResult.Add("BookXml", tsXml)
		mhResult.Add("FsXml", FsXml)
		mhResult.Add("url1", sUrl1)
		exportUrl = toJson(mhResult, False)
		Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
		Response.Write(exportUrl)
		Response.Flush()
		Response.Close()
	End Sub

End Class
