Imports System
Imports System.Text
Imports System.Resources
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Collections
Imports Microsoft.VisualBasic
Imports System.Xml
Imports ESCal10
Imports ESWeb10.inc

''' <summary>
''' Handles a posted request to expand a save area of a book held in session by a number of rows or
''' columns. It then merges posted cell values, recalculates formulas, applies any fill rules to the
''' new range, stores the book back and replies with JSON.
''' </summary>
Public Class RequestUrl_expendForm
           Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState
	''' <summary>
	''' makeResult writes errNum and errMsg only when mbHasError is True, so these defaults never
	''' reach the client on success.
	''' </summary>
	Dim mbHasError As Boolean = False  ' 用于传递错误的全局变量
	Dim miErrNum As Integer = -1   ' 用于传递错误的全局变量
	Dim msErrMsg As String = "error"  ' 用于传递错误的全局变量
	Dim thisBookKey As String
	''' <summary>
	''' Session table of book data keyed by the query-string value k; Page_Init1 makes sure it is
	''' never Nothing before Page_Load reads it.
	''' </summary>
	Private mhBookDatas As Hashtable
	Private moBaseBook As BaseBook
	Dim mArrResult As New ArrayList
	Dim iFillRows As Integer
	Dim sParams As String
	Dim sCS As String
	Dim sCR As String
	Dim sCC As String
	Dim sAddNum As String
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
	''' Init runs before Load, so a missing "bookDatas" entry becomes an empty table here.
	''' </summary>
	Protected Sub Page_Init1(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
		If Me.Session("bookDatas") IsNot Nothing Then
			mhBookDatas = Me.Session("bookDatas")
		Else
			mhBookDatas = New Hashtable
		End If
	End Sub
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		' Without a session connection nothing is done and the client gets error 64.
		If Me.Session("conn") Is Nothing Then
			mbHasError = True
			miErrNum = 64
			msErrMsg = mRm.GetString("S00272")
			makeResult()
		Else
			Dim hasLoaded As Boolean = False
			Try
				thisBookKey = Request.QueryString("k")
				' Rebuilds the working book from the BookData stored under key k.
				moBaseBook = New BaseBook(thisConn, mhBookDatas(thisBookKey), False)

				sParams = Request.Form("data")
				sCS = Request.Form("cs")
				sCR = Request.Form("cr")
				sCC = Request.Form("cc")
				sAddNum = Request.Form("num")
				' Implicit conversion to Integer: a missing or non-numeric fillnum throws and is
				' reported as error 239 below.
				iFillRows = Request.Form("fillnum")
				Dim oRules As Rules
				Dim sFlds As String = Request.Form("flds")
				Dim cDim As String = "r"
				Dim oFNode As XmlElement
				Dim oSaveArea As XmlElement
				Dim iLastDim As Integer
				Dim arrParam As ArrayList
				' cs is zero-based while the sh attribute is one-based, hence the +1; the f
				' element must contain the posted cell, e.g. cs=0, cr=5, cc=2 matches sh='1' with
				' r1<=5<=r2 and c1<=2<=c2. With no match oFNode is Nothing and the next line
				' throws.
				oFNode = moBaseBook.moTsNode.SelectSingleNode("t/f[@sh='" & CDbl(sCS) + 1 & "' and @r1<=" & CDbl(sCR) & " and " & CDbl(sCR) & "<=@r2 and @c1<=" & CDbl(sCC) & " and " & CDbl(sCC) & "<=@c2 ]")
				' Rows are the default direction, anchored at the area's last row.
				iLastDim = CInt(oFNode.GetAttribute("r2"))
				'如果选择的保存区域不能扩行,则重算最后位置
				oSaveArea = oFNode.ParentNode
				' A save area with s=3, or s=4 whose f has hm="2", grows across columns and is
				' anchored at c2 instead.
				If oSaveArea.GetAttribute("s") = 3 Then
					cDim = "c"
					iLastDim = CInt(oFNode.GetAttribute("c2"))
				ElseIf oSaveArea.GetAttribute("s") = 4 Then
					'判断f中的hm=2或者1行subTotal，横扩 
					If oFNode.GetAttribute("hm") = "2" Then
						cDim = "c"
						iLastDim = CInt(oFNode.GetAttribute("c2"))
					End If
				End If
				' expandForm receives the last index minus one, e.g. r2=10 is passed as 9.
				iLastDim = iLastDim - 1
				moBaseBook.expandForm(cDim, CType(sAddNum, Long), iLastDim, oSaveArea, True, False)

				' Merges the posted values into moArrV and collects the changed cells in arrParam,
				' which the next call uses to mark dependent formula cells.
				moBaseBook.moArrV = joinClnArrV(moBaseBook.moArrV, sParams, False, Nothing, arrParam, True, moBaseBook)
				moBaseBook.moCalculator.getNeedCalCellsByArrParam(arrParam, moBaseBook.mhFormulaCells)
				If moBaseBook.NeedCalFormulas = True Then
					moBaseBook.CalFormulas()
				End If
				Dim strFillRules As String
				strFillRules = ""
				' strFillRules goes in empty and is tested afterwards; only a non-empty result
				' turns on rule application.
				Rules.GetRules(strFillRules, sFlds, moBaseBook.moTsNode)
				If strFillRules.Length > 0 Then
					oRules = New Rules
					Dim iSh As Integer
					Dim irr1 As Integer
					Dim jReef As Integer
					Dim iCc1 As Integer
					Dim jCeef As Integer
					' The fill range starts at the posted cell and runs fillnum cells along the
					' expansion direction, e.g. cr=5, fillnum=3 on rows gives rows 5 to 7 in
					' column cc.
					iSh = CInt(CDbl(sCS) + 1)
					irr1 = CInt(sCR)
					jReef = irr1
					iCc1 = CInt(sCC)
					jCeef = iCc1
					If cDim = "r" Then
						jReef = irr1 + iFillRows - 1
					Else
						jCeef = iCc1 + iFillRows - 1
					End If
					' A rule failure only records the error; the book is still saved to session
					' and the reply reports the failure.
					If Not oRules.Rule_Apply("manualFill", strFillRules, Nothing, thisConn, mRm, moBaseBook, False, False, False, iSh, irr1, iCc1, jReef, jCeef) Then
						miErrNum = oRules.errNumber
						msErrMsg = oRules.errDesc
						mbHasError = True
					End If
				End If
			Catch ex As Exception
				mbHasError = True
				miErrNum = 239
				msErrMsg = ex.Message
				makeResult()
				Return
			End Try
			saveBookToSession(Me, moBaseBook)
			makeResult()
		End If
	End Sub
	''' <summary>
	''' Builds the JSON reply from the error fields, echoes the xh-id request header and closes the
	''' response.
	''' </summary>
	Private Sub makeResult()
		Dim sReturn As String = "{isOk:false,errNum:-29,errMsg:'error'}"
		Dim hsTb As New Hashtable()

		hsTb.Add("isOk", Not mbHasError)
		If mbHasError Then
			hsTb.Add("errNum", miErrNum)
			hsTb.Add("errMsg", msErrMsg)

		Else

			' On success the client is told that both expand and expandForm happened.
			hsTb.Add("expand", True)
			hsTb.Add("expandForm", True)
		End If
		sReturn = toJson(hsTb, False)
		Response.AppendHeader("xh-id", getXHID(Me.Request.Headers))
		Response.Write(sReturn)
		Response.Flush()
		Response.Close()
	End Sub
End Class
