' Renders every department as a grid row with a checkbox and ticks the rows whose ids arrive in
' the Ids query parameter, so a caller can pick several departments. On the first request only,
' Page_Load checks the session connection, reads the Ids, Nms and row parameters, and keeps row in
' a hidden field. It then has GetDepts fill the grid, and a startup script passes the ids to the
' client function SetDeptNames. Each checkbox cell calls GetDeptNames when clicked.
Imports System.Web
Imports Microsoft.Web.UI.WebControls
Imports adotnet = System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text.RegularExpressions

'-----------------------------------------------------------------------------
' 类名：ESWeb10.ShowSelectDepts
' 继承：ESBasePage
' 功能：显示多个可供选择的部门。
'-----------------------------------------------------------------------------
Public Class ShowSelectDepts
	Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState

#Region " Web 窗体设计器生成的代码 "

	Protected WithEvents grdDepts As System.Web.UI.WebControls.DataGrid
	Protected WithEvents hidIds As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents hidDepts As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents hidRow As System.Web.UI.HtmlControls.HtmlInputHidden
	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not (mRm Is Nothing) Then
			Page.DataBind()
		End If

		' Without a connection stored in the session no departments can be loaded, so the error
		' window is raised and the rest of the load is skipped.
		If Session("conn") Is Nothing Then
			errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
			Page.DataBind()
			Return
		End If

		' The query string is read and the grid built only on the first request; postbacks return
		' here.
		If Page.IsPostBack Then
			Return
		End If

		Dim sRow As String
		Dim sDeptIds, sDeptNames As String
		' Comparing to "" treats a missing parameter (Nothing) the same as an empty one, so both
		' give an empty id list.
		If Request.QueryString("Ids") = "" = False Then
			sDeptIds = Request.QueryString("Ids")
		Else
			sDeptIds = ""
		End If

		If Request.QueryString("Nms") = "" = False Then
			sDeptNames = Server.UrlDecode(Request.QueryString("Nms"))
		Else
			sDeptNames = ""
		End If

		If Request.QueryString("row") = "" = False Then
			' A row value numerically equal to zero is stored as the text "0", so "00" becomes
			' "0"; any other value is kept as sent.
			sRow = IIf(Request.QueryString("row") = 0, "0", Request.QueryString("row"))
		Else
			sRow = ""
		End If
		hidRow.Value = sRow
		sRow = hidRow.Value
		GetDepts(sDeptIds, sDeptNames)
		Dim sScript As String = ""
		sScript = "<SCRIPT LANGUAGE=javascript>"
		' The ids are JavaScript-encoded so that quotes or backslashes in them cannot end the
		' string literal in the generated call.
		sScript = sScript & "SetDeptNames('" & HttpUtility.JavaScriptStringEncode(sDeptIds) & "');"
		sScript = sScript & "</SCRIPT>"
		Page.ClientScript.RegisterStartupScript(Me.GetType(), "sScript", sScript)
	End Sub

	Private Sub GetDepts(ByVal sDeptIds As String, ByVal sDeptNames As String)
		' The grid is filled only while it has no items, so checkboxes are never added to it
		' twice.
		If grdDepts.Items.Count > 0 Then
		Else

			Dim mDepts As ESSa10.ESDepts = New ESSa10.ESDeptsClass
			Try
				mDepts.conn(thisConn.m_State)

				' A failed load shows the component's own error number and text, and the grid
				' stays empty.
				If mDepts.GetAll(-1, "") = False Then
					errWindow.errDebug(Me, mDepts.errNumber, mDepts.errDescription, True)
					mDepts = Nothing
					Page.DataBind()
					Exit Sub
				End If

				If mDepts.Count = 0 Then
					Exit Sub
				End If

				Dim i As Integer
				Dim oDeptsTable As New adotnet.DataTable
				With oDeptsTable
					' The first column carries no data and only reserves the cell that later
					' receives the checkbox; the loop below reads cell 1 as the id and cell 2 as
					' the name, so the columns must stay in this order.
					.Columns.Add(New System.Data.DataColumn(mRm.GetString("S00426"), GetType(System.String)))
					.Columns.Add(New System.Data.DataColumn("id", GetType(System.String)))
					.Columns.Add(New System.Data.DataColumn(mRm.GetString("S00328"), GetType(System.String)))
				End With

				Dim oDeptsRow As adotnet.DataRow
				' The department collection is indexed from 1 to Count.
				For i = 1 To mDepts.Count()
					oDeptsRow = oDeptsTable.NewRow
					oDeptsRow(1) = CType(mDepts.Item(i), ESSa10.ESDept).Id
					oDeptsRow(2) = CType(mDepts.Item(i), ESSa10.ESDept).Name
					oDeptsTable.Rows.Add(oDeptsRow)
				Next
				Dim oDeptsView As New System.Data.DataView(oDeptsTable)
				With grdDepts
					.DataSource = oDeptsView
					.CellPadding = 3
					.CellSpacing = 0
					.DataBind()
				End With
				Dim chk As CheckBox
				' Checkboxes can only be added once DataBind has created the items. A row is
				' ticked by whole-id match, so ids "12,3" tick id 3 but not id 1 or id 2.
				For i = 0 To grdDepts.Items.Count - 1

					With grdDepts.Items(i)
						.Cells(0).Width = Unit.Parse("40")
						.Cells(2).Width = Unit.Parse("400")
						chk = New CheckBox
						.Cells(0).Controls.Add(chk)

						.Cells(0).Attributes.Add("onclick", "javascript:GetDeptNames()")
						' A row is ticked when its id text occurs in sDeptIds as a whole item, not inside a longer id.
						If Regex.IsMatch(sDeptIds, "(^|[^0-9A-Za-z])" & Regex.Escape(.Cells(1).Text) & "($|[^0-9A-Za-z])") Then
							CType(.Cells(0).Controls(0), CheckBox).Checked = True
						End If
					End With

				Next
			Catch ex As System.Exception
				' Any failure is rethrown as a plain Exception whose message is the full text of
				' the original, stack trace included.
				Throw New System.Exception(ex.ToString)
			Finally
				mDepts = Nothing
			End Try
		End If

	End Sub

	''' <summary>
	''' Names the grid's cell positions (checkbox, id, name), matching the index literals used in
	''' GetDepts.
	''' </summary>
	Private Enum enumGrdCol
		col_check = 0
		col_id = 1
		col_name = 2
	End Enum


End Class
