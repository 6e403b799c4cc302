' Splits all roles between two list boxes: roles whose ids arrive in the Ids query parameter go to
' lstSelRoles, and the rest go to lstRoles. On the first request only, Page_Load checks the
' session connection and stores the rolesCanSel parameter in view state. GetCanSel must run before
' GetRoles, because it narrows that list to built-in roles. GetRoles then leaves those roles out
' of both boxes.
Imports System.Web
Imports System.Web.UI.WebControls
Imports adotnet = System.Data
Imports Microsoft.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls


'-----------------------------------------------------------------------------
' 类名：ESWeb10.ShowSelectRoles
' 继承：ESBasePage
' 功能：显示多个可供选择的角色。
'-----------------------------------------------------------------------------
Public Class ShowSelectRoles
	Inherits ESBasePage
	Implements System.Web.SessionState.IRequiresSessionState

#Region " Web 窗体设计器生成的代码 "

	Protected WithEvents lstRoles As System.Web.UI.WebControls.ListBox
	Protected WithEvents btnRight As System.Web.UI.HtmlControls.HtmlInputButton
	Protected WithEvents btnLeft As System.Web.UI.HtmlControls.HtmlInputButton
	Protected WithEvents btnAllRight As System.Web.UI.HtmlControls.HtmlInputButton
	Protected WithEvents btnAllLeft As System.Web.UI.HtmlControls.HtmlInputButton
	Protected WithEvents lstSelRoles As System.Web.UI.WebControls.ListBox
	Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not (mRm Is Nothing) Then
			Page.DataBind()
		End If

		If Session("conn") Is Nothing Then
			errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
			Page.DataBind()
			Exit Sub
		End If

		If Page.IsPostBack Then
			Exit Sub
		End If

		Dim sRoleIds, sRoleNames As String
		' A missing parameter is tested with Is Nothing here, so a parameter sent empty still
		' gives an empty string.
		If Request.QueryString("Ids") Is Nothing = False Then
			sRoleIds = Request.QueryString("Ids").ToString
		Else
			sRoleIds = ""
		End If

		If Request.QueryString("Nms") Is Nothing = False Then
			sRoleNames = Server.UrlDecode(Request.QueryString("Nms").ToString)
		Else
			sRoleNames = ""
		End If

		If Request.QueryString("rolesCanSel") Is Nothing = False Then
			' Kept in view state so that GetCanSel can rewrite it and GetRoles can read the
			' result.
			ViewState("rolesCanSel") = Request.QueryString("rolesCanSel")
		Else
			ViewState("rolesCanSel") = ""
		End If

		GetCanSel()
		GetRoles(sRoleIds, sRoleNames)
	End Sub

	Private Sub GetCanSel()
		' An empty list means no role is hidden.
		If ViewState("rolesCanSel") = "" Then
			Exit Sub
		End If

		' A failed lookup does not stop the loop; the next id is still checked.
		On Error Resume Next

		Dim i As Integer
		Dim arrValue() As String
		Dim oRole As ESSa10.ESRole
		Dim sName As String
		Dim bBuiltIn As Boolean

		arrValue = Split(ViewState("rolesCanSel"), ",")
		For i = 0 To UBound(arrValue)
			oRole = New ESSa10.ESRoleClass
			oRole.conn(thisConn.m_State)
			oRole.GetOne(1, arrValue(i), False)
			' Reset first so that if reading BuiltIn raises a skipped error, the id counts as not
			' built in rather than keeping the previous role's value.
			bBuiltIn = False
			bBuiltIn = oRole.BuiltIn
			If bBuiltIn Then
				' Builds a comma list of built-in ids only; "5,7" with just role 7 built in yields
				' "7".
				sName = IIf(sName = "", arrValue(i), sName & "," & arrValue(i))
			End If
			oRole = Nothing

		Next
		' When no id is built in, sName is still Nothing, which the later comparisons with ""
		' treat as an empty list.
		ViewState("rolesCanSel") = sName

	End Sub

	Private Sub GetRoles(ByVal sRoleIds As String, ByVal sRoleNames As String)

		Dim oRoles As ESSa10.ESRoles
		Dim i As Integer

		oRoles = New ESSa10.ESRolesClass
		Try
			oRoles.conn(thisConn.m_State)
			' A failed load shows the component's error, and both lists stay empty.
			If oRoles.GetAll(False) = False Then
				errWindow.errDebug(Me, oRoles.errNumber, oRoles.errDescription, True)
				oRoles = Nothing
				Page.DataBind()
				Exit Sub
			End If
			If oRoles.Count = 0 Then
				Exit Sub
			End If

			For i = 1 To oRoles.Count
				' Ids are wrapped in commas before InStr so only whole ids match: with Ids "2,15",
				' role 5 is not found and goes to lstRoles, while role 15 goes to lstSelRoles.
				If sRoleIds = "" Or (sRoleIds <> "" And InStr("," & sRoleIds & ",", "," & DirectCast(oRoles.Item(i), ESSa10.ESRole).Id & ",") = 0) Then
					' And binds tighter than Or, so this reads "no hidden list, or the role's id
					' is not in it"; a role kept in rolesCanSel appears in neither box.
					If ViewState("rolesCanSel") = "" Or ViewState("rolesCanSel") <> "" And InStr("," & ViewState("rolesCanSel") & ",", "," & DirectCast(oRoles.Item(i), ESSa10.ESRole).Id & ",") = 0 Then
						Me.lstRoles.Items.Add(DirectCast(oRoles.Item(i), ESSa10.ESRole).Name)
						' Each item shows the role name and carries the role id as its value.
						Me.lstRoles.Items(lstRoles.Items.Count - 1).Text = DirectCast(oRoles.Item(i), ESSa10.ESRole).Name
						Me.lstRoles.Items(lstRoles.Items.Count - 1).Value = DirectCast(oRoles.Item(i), ESSa10.ESRole).Id
					End If
				Else
					If ViewState("rolesCanSel") = "" Or ViewState("rolesCanSel") <> "" And InStr("," & ViewState("rolesCanSel") & ",", "," & DirectCast(oRoles.Item(i), ESSa10.ESRole).Id & ",") = 0 Then
						Me.lstSelRoles.Items.Add(DirectCast(oRoles.Item(i), ESSa10.ESRole).Name)
						Me.lstSelRoles.Items(lstSelRoles.Items.Count - 1).Text = DirectCast(oRoles.Item(i), ESSa10.ESRole).Name
						Me.lstSelRoles.Items(lstSelRoles.Items.Count - 1).Value = DirectCast(oRoles.Item(i), ESSa10.ESRole).Id
					End If
				End If
			Next

			' Preselects the first available role.
			Me.lstRoles.SelectedIndex = 0
			oRoles = Nothing
		Catch ex As System.Exception
			' The original exception's full text, stack trace included, becomes the message of a
			' new plain Exception.
			Throw New System.Exception(ex.ToString)
		Finally
			oRoles = Nothing
		End Try
	End Sub

End Class
