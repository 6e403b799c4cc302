' Code-behind for a batch-entry page that works on items named by the srcIds and swiIds query
' values and checks them back in when it finishes. Page_Load keeps the query values in ViewState
' so that every postback can use them. btnOk_Click checks the required rows, turns each checked
' row into a Data element under a Datas root, and passes the resulting XML to DealWis. The OK and
' Cancel paths both call CheckIn and then tell the parent window through ReturnDeptsSet, passing
' true only after DealWis succeeds.
Option Strict Off
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ESCommon
Imports System.Xml
Imports System.Resources

Partial Public Class Main_todoBatch
	Inherits ESBasePage
    ''' <summary>
    ''' The check-in paths use this shared instance, connected with only the connection state.
    ''' </summary>
    Private oEm As ESCore.ESM = New ESCore.ESM
    Private oNode As XmlElement
    Private a_Xml As XmlDocument = New XmlDocument
    Private oNod As XmlElement
    Private a_Root As XmlElement

	Public msBrowserLang As String = "" '页面使用的语言（简码）
	''' <summary>
	''' Required row Ids as a comma-separated list; a leading comma is expected so that the first Id
	''' also matches the ",Id," search in btnOk_Click.
	''' </summary>
	Public fldNotNull As String = ""

    ''' <summary>
    ''' Not tied to the page's Disposed event, which ends every request: the items stay checked out
    ''' while the user fills them in, and OK and Cancel check them in.
    ''' </summary>
    Private Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)
        oEm.connect(Me.thisConn.m_state)
        ' Subtracting vbObjectError turns the component's error number back into its own code
        ' before it is reported.
        If Not oEm.CheckIn(CStr(Me.ViewState("srcIds")), CStr(Me.ViewState("swiIds"))) Then errWindow.errDebug(Me, oEm.errNumber - vbObjectError, oEm.errDescription)
		errWindow.innerScript(Me, " window.parent.ReturnDeptsSet(false);")
	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'在此处放置用户代码以初始化页面
		Me.DataBind()
		If Not IsPostBack Then
			' The query values exist only on the first request, so they go into ViewState, where
			' later postbacks and the check-in calls read them.
			Me.ViewState("tid") = Request.QueryString("tid")
			Me.ViewState("rtid") = Request.QueryString("rtid")
			Me.ViewState("swiIds") = Request.QueryString("swiIds")
			Me.ViewState("srcIds") = Request.QueryString("srcIds")
			a_Root = a_Xml.CreateElement("Datas")
			Me.InitData()
		Else
			a_Root = a_Xml.CreateElement("Datas")
			Me.InitData()
		End If
	End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' This local instance hides the field: DealWis runs on it, while checkin() still uses the
        ' field's instance.
        Dim oEm As ESCore.ESM = New ESCore.ESMClass
		Dim flds As String = ""
		Dim rowsCount As Integer
		' With fldNotNull ",3,5", a row whose Id is 5 searches ",3,5," for ",5," and finds it, so
		' that row counts as missing when it is unchecked or its text is blank.
		If fldNotNull <> "" Then
			' Every row is expected to hold a hidden Id in cell 0, a checkbox and a label in cell
			' 1, and a text input in cell 2.
			For i As Integer = 0 To tbbatch.Rows.Count - 1
				Dim hdValue As WebControls.HiddenField = CType(tbbatch.Rows(i).Cells(0).Controls(0), WebControls.HiddenField)
				Dim chk As HtmlControls.HtmlInputCheckBox = CType(tbbatch.Rows(i).Cells(1).Controls(0), HtmlControls.HtmlInputCheckBox)
				Dim lblText As WebControls.Label = CType(tbbatch.Rows(i).Cells(1).Controls(1), WebControls.Label)
				Dim txtValue As HtmlControls.HtmlInputText = CType(tbbatch.Rows(i).Cells(2).Controls(0), HtmlControls.HtmlInputText)
				' A row is missing when its Id is one of fldNotNull's and it is unchecked or its value
				' is blank.
				If (fldNotNull & ",").IndexOf("," & hdValue.Value & ",") <> -1 And (txtValue.Value.Trim = "" Or chk.Checked = False) Then
					flds = flds & "," & lblText.Text.Replace("：", "")
				End If
			Next
			If flds <> "" Then
				'请输入【{0}】中必填项的信息！！
				errWindow.innerScript(Me, "alert('" & publicCls.rmFunc(mRm.GetString("S01009"), flds.Substring(1)) & "');", "JavaScript", "showMsgClientScript")
				Exit Sub
			End If
		End If
		rowsCount = tbbatch.Rows.Count '记录行数
		Dim strId As String
		Dim strV As String
		Try '添加记录
			' Only checked rows are added, each as a Data element with trimmed Id and v
			' attributes.
			For i As Integer = 0 To rowsCount - 1
				Dim chk As HtmlControls.HtmlInputCheckBox = CType(tbbatch.Rows(i).Cells(1).Controls(0), HtmlControls.HtmlInputCheckBox)
				If chk.Checked Then
					Dim hdValue As WebControls.HiddenField = CType(tbbatch.Rows(i).Cells(0).Controls(0), WebControls.HiddenField)
					strId = hdValue.Value.Trim
					Dim txtValue As HtmlControls.HtmlInputText = CType(tbbatch.Rows(i).Cells(2).Controls(0), HtmlControls.HtmlInputText)
					strV = txtValue.Value.Trim
					oNode = a_Xml.CreateElement("Data")
					oNode.SetAttribute("Id", strId) '改变属性“id''’的值
					oNode.SetAttribute("v", strV) '改变属性“v”的值
					a_Root.AppendChild(oNode)
				End If
			Next
		Catch ex As Exception
			Me.checkin()
		End Try
		If a_Root Is Nothing Then
			Me.checkin()
		End If
		Dim xmlOut As String
		If a_Root.HasChildNodes = True Then
			xmlOut = a_Root.OuterXml
		Else
			' When no row is checked, DealWis receives an empty string instead of an empty Datas
			' element.
			xmlOut = ""
		End If
		' Unlike the check-in connection, this one also passes the page's connection object and
		' True.
		oEm.connect(Me.thisConn.m_state, Me.thisConn.conn, True)
		' The items are checked in whether DealWis succeeds or fails; only success tells the
		' parent true.
		If oEm.DealWis(Me.Session("repref"), Me.ViewState("swiIds"), xmlOut, Me.ViewState("srcIds")) Then
			Me.checkin()
			errWindow.innerScript(Me, "putOffShelter();window.parent.ReturnDeptsSet(true);")
		Else
			errWindow.innerScript(Me, "putOffShelter()")
			errWindow.errDebug(Me, oEm.errNumber - vbObjectError, oEm.errDescription)
			Me.checkin()
		End If
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		oEm.connect(Me.thisConn.m_state)
		If Not oEm.CheckIn(CStr(Me.ViewState("srcIds")), CStr(Me.ViewState("swiIds"))) Then errWindow.errDebug(Me, oEm.errNumber - vbObjectError, oEm.errDescription)
		errWindow.innerScript(Me, " window.parent.ReturnDeptsSet(false);")
	End Sub

    Public Sub checkin()
        oEm.connect(Me.thisConn.m_state)
        If Not oEm.CheckIn(CStr(Me.ViewState("srcIds")), CStr(Me.ViewState("swiIds"))) Then
            errWindow.errDebug(Me, oEm.errNumber - vbObjectError, oEm.errDescription)
        End If
    End Sub

    ''' <summary>
    ''' Explicit values keep each member's number fixed if members are reordered.
    ''' </summary>
    Public Enum StdType As Integer
        unknown = 0
        stdSysvar = 1
        stdAutoId = 2
        stdDropdown = 3
        stdTree = 4
        stdList = 5
        stdQry = 6
        stdNotQry = 7
    End Enum

    Public Enum TableStyle As Integer
        simple = 1
        byRow = 2
        byCol = 3
        cross = 4
    End Enum

End Class 'Main_todoBatch
