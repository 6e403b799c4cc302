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
Imports ESWeb10.inc

''' <summary>
''' Takes encrypted cell XML for the session book k, decrypts it and loads it into the local
''' database for the book's RtId. It then applies the save-time filter rules that match the book and
''' stores the result back in session.
''' </summary>
Public Class RequestUrl_preSaveByXl
	Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState
	Private thisBookData As BookData
	Private thisBookKey As String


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
	Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim mhResult As New Hashtable
		' No session connection returns error 60.
		If Me.Session("conn") Is Nothing Then
			mhResult.Add("isOk", False)
			mhResult.Add("errNum", 60)
			mhResult.Add("errMsg", mRm.GetString("S00272"))
			Dim mSResult As String = toJson(mhResult, False)
			Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
			Response.Write(mSResult)
			Response.Flush()
			Response.Close()
			Exit Sub
		End If
		Dim sReturn As String
		thisBookKey = Me.Request.QueryString("k")
		Dim tBooks As Hashtable
		' The book is looked up under k in the session's bookDatas, so a missing table or key
		' throws here.
		tBooks = Me.Session("bookDatas")
		thisBookData = tBooks(thisBookKey)
		Dim oCal As New Calculator
		' Decrypted with the same key string newCaseByXl uses for encryption.
		Dim bookRc As String = oCal.DecryptMessage(Me.Request.Form("data"), "ENCRYPTION_KEY_PLACEHOLDER")
		oCal = Nothing
		Dim oDoc As New XmlDocument
		oDoc.LoadXml(bookRc)
		Dim oRoot As XmlElement = oDoc.DocumentElement
		RcXml2LocalDB(oRoot, thisBookData.thisBook.RtId, thisBookKey, thisConn.conn, True)
		' Rules run after the posted cells reach the local database, so they act on the submitted
		' values.
		applyRulesAtPreSave()
		mhResult.Add("isOk", True)
		sReturn = toJson(mhResult, False)
		Response.Write(sReturn)
		Response.Flush()
		Response.Close()
	End Sub
	''' <summary>
	''' Collects the ids of matching save-filter rules and applies them to a BaseBook rebuilt from
	''' the session data; with no matching rule it returns without touching the book.
	''' </summary>
	Private Sub applyRulesAtPreSave()
		Dim oConnInfo As connInfo
		oConnInfo = Me.Session("conn")
		Dim esRules As ESCore.ESRules
		esRules = New ESCore.ESRulesClass
		Dim RuleIds As String = ""
		'如果没有排除 也没有手工应用 则返回
		esRules.conn(oConnInfo.m_state)
		Dim filter As ESCore.CESType_FilterRule
		filter.rtIds = thisBookData.thisBook.RtId
		filter.RuleType = CInt(ESCore.Enum_esRuleType.esrule_filterSave)
		' wftId is set only when positive; otherwise the filter keeps its default.
		If thisBookData.thisBook.wftId > 0 Then
			filter.wftId = CInt(thisBookData.thisBook.wftId)
		End If
		' The rule operation depends on whether the book is new or being edited.
		filter.Op = IIf(thisBookData.thisBook.IsNew, ESCore.Enum_esRuleOp.esrop_saveByXl_new, ESCore.Enum_esRuleOp.esrop_saveByXl_edit)
		esRules.setFilter(filter)
		If esRules.GetAll(False) Then
			Dim i As Integer
			' Rule items are 1-based, and their ids are joined into a comma-separated list.
			For i = 1 To esRules.Count
				f_appItemToList(esRules.item(i).RuleId, RuleIds, ",")
			Next
		End If

		If RuleIds.Length = 0 Then
			Exit Sub
		End If
		Dim oBaseBook As BaseBook
		oBaseBook = New BaseBook(oConnInfo, thisBookData, False)
		oBaseBook.showDataOnOpenCase_(False)
		Dim oRules As Rules
		oRules = New Rules()
		' Passes -1 for every sheet, row and column bound instead of a cell range.
		If Not oRules.Rule_Apply("manualApply", RuleIds, Nothing, oConnInfo, mRm, oBaseBook, False, False, False, -1, -1, -1, -1, -1) Then
			' Response.End stops the request here, so neither the local database nor the session
			' is updated and Page_Load's success reply is never written.
			errWindow.ResponseErr(Me, oRules.errNumber, oRules.errDesc)
			Response.End()
		End If
		' Applied results are written to the local database first and then to the session copy.
		oBaseBook.xl_2_localDb()
		'保存到session
		saveBookToSession(Me, oBaseBook)
	End Sub

End Class
