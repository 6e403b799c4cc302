Imports ESBase
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Lists the users of the role passed in the query string. The list can be replaced from the client
''' through hidAclUsers and is saved back as the role's membership by btnOk_Click.
''' </summary>
Public Class sysRoleUser
	Inherits ESBasePage

	''' <summary>
	''' The connection check and page binding run on every request. The grid is also rebuilt on
	''' postbacks, so its rows follow the hidAclUsers value just posted.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Session ("conn") is nothing then
			errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
			exit sub
		end if
		if not mRm is nothing then
			page.DataBind
        end if
        If Not IsPostBack Then
            InitData()
            If ViewState("roleId") = "" Or ViewState("roleName") = "" Then Exit Sub
            GetAllUsers()
        Else
            GetAllUsers()
        End If
	End Sub
    Private Sub InitData()
        If Request.QueryString("roleId") IsNot Nothing Then
            ViewState("roleId") = Request.QueryString("roleId")
        Else
            ViewState("roleId") = ""
        End If
        If Request.QueryString("roleName") IsNot Nothing Then
            ViewState("roleName") = Server.UrlDecode(Request.QueryString("roleName"))
        Else
            ViewState("roleName") = ""
        End If
        If Request.QueryString("builtIn") IsNot Nothing Then
            ' builtIn becomes True only for the exact value "1"; anything else, or no value, gives
            ' False.
            ViewState("builtIn") = (Request.QueryString("builtIn") = "1")
        Else
            ViewState("builtIn") = False
        End If
        ' Uses the decoded name kept in ViewState.
        txtName.Value = ViewState("roleName")
        txtName.Disabled = True
    End Sub
    ''' <summary>
    ''' Loads either the users named in hidAclUsers or, when that field is empty, the current role
    ''' members. It fills the grid and the count label, and writes built-in user ids to hidBuiltIn.
    ''' </summary>
    Private Sub GetAllUsers()
        Dim builtInValue As String
        Dim i As Integer
        Dim filterUser As New ESSa10.CESType_FilterUser
        Dim objUsers As New ESSa10.ESUsers
        Dim objHome As New ESSa10.ESHome
        Dim row As DataRow
        Dim aId As String
        Dim dt As New DataTable()
        ' The comma-wrapped copy is used only to test for emptiness and for the ",null," marker;
        ' the raw hidden value is what GetAllInUsers receives.
        aId = IIf(hidAclUsers.Value <> "", "," + hidAclUsers.Value + ",", "")

        Try
            objUsers.conn(thisConn.m_state)
            objHome.conn(thisConn.m_state)
            hidIsOuter.Value = IIf(objHome.AllowOuter, 1, 0)

            If aId <> "" Then
                ' For the literal list "null" no load call is made, so the grid is built from
                ' objUsers without fetching any users.
                If aId = ",null," Then
                Else
                    If Not objUsers.GetAllInUsers(hidAclUsers.Value, Nothing) Then
                        errWindow.errDebug(Me, objUsers.errNumber, objUsers.errDescription, True)
                        Exit Sub
                    End If
                End If
            Else
                ' With no posted list, members come from a filter on the role id held in
                ' ViewState.
                filterUser.roleId = ViewState("roleId")
                objUsers.setFilter(filterUser)
                If Not objUsers.GetAll Then
                    errWindow.errDebug(Me, objUsers.errNumber, objUsers.errDescription, True)
                    Exit Sub
                End If
            End If
            lblCount.InnerText = mRm.GetString("S00667") & objUsers.Count & mRm.GetString("S00668")

            With dt
                .Columns.Add(New Data.DataColumn("id", GetType(String)))
                .Columns.Add(New Data.DataColumn("builtIn", GetType(String)))

                ' These two column names come from resources, so the headers are localized. Column
                ' order matters because grid_itemDataBound and btnOk_Click address cells by
                ' position.
                .Columns.Add(New Data.DataColumn(mRm.GetString("S00321"), GetType(String)))
                .Columns.Add(New Data.DataColumn(mRm.GetString("S00328"), GetType(String)))
                .Columns.Add(New Data.DataColumn("depId", GetType(String)))
            End With

            For i = 1 To objUsers.Count
                Dim objUser As ESSa10.ESUser
                objUser = objUsers.Item(i)
                row = dt.NewRow()
                row(0) = objUser.Id
                row(1) = IIf(objUser.BuiltIn, 1, 0)
                row(2) = objUser.Name
                row(3) = objUser.deptName
                row(4) = objUser.deptId 
                dt.Rows.Add(row)
                ' Built-in ids are collected only when the page was opened with builtIn=1.
                If objUser.BuiltIn And ViewState("builtIn") Then
                    builtInValue += "," + CStr(objUser.Id)
                End If
                objUser = Nothing
            Next
            Dim dtv As New DataView(dt)
            ' Mid drops the leading comma, so ",1,5" gives "1,5".
            hidBuiltIn.Value = Mid(builtInValue, 2)
            With grd
                .Width = Unit.Parse("98%")
                .CellPadding = 0
                .CellSpacing = 0
                .HeaderStyle.BackColor = Drawing.Color.FromName("#c9d7e4")
                .HeaderStyle.Height = Unit.Parse("24px")
                .DataSource = dtv
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
            End With
        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
            Exit Sub
        Finally
            objUsers = Nothing
            objHome = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Cell 0 is the checkbox column, so bound data is shifted by one: cell 1 holds the id and cell
    ''' 2 the builtIn flag, and both are hidden. In a built-in role, a built-in user's box is forced
    ''' checked and disabled.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        e.Item.Cells(0).Width = Unit.Parse("40px")
        e.Item.Cells(1).Style.Add("display", "none")
        e.Item.Cells(2).Style.Add("display", "none")
        ' Cell 2 text is "1" because row(1) was set to 1 for built-in users.
        If ViewState("builtIn") And e.Item.Cells(2).Text = "1" Then
            CType(e.Item.Cells(0).Controls(1), HtmlInputCheckBox).Checked = True
            CType(e.Item.Cells(0).Controls(1), HtmlInputCheckBox).Disabled = True
        End If
    End Sub
    ''' <summary>
    ''' Checkbox states are ignored here; only the id cells of the grid rows are read.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        '表格中列出的用户即角色的成员
        Dim oRole As New ESSa10.ESRole
        Dim dba As ESCommon.IDBAccessor
        Dim i As Integer
        Dim strId As String = ""
        Try
            oRole.conn(thisConn.m_state)
            ' The role must load first, otherwise the save stops with the role's error.
            If Not oRole.GetOne(1, ViewState("roleId"), False) Then
                errWindow.errDebug(Me, oRole.errNumber, oRole.errDescription, True)
                Exit Sub
            End If
            For i = 0 To grd.Items.Count - 1
                ' Reads each id from the hidden bound cell's text; Mid below drops the leading
                ' comma.
                strId += "," + grd.Items(i).Cells(1).Text
            Next
            ' SetUsers runs on this accessor, and CommitTrans is reached only after SetUsers
            ' reports success.
            dba = New ESCommon.DBPub().CreateDBA(thisConn.m_state)
            If Not oRole.SetUsers(dba, Mid(strId, 2)) Then
                errWindow.errDebug(Me, oRole.errNumber, oRole.errDescription, True)
                Exit Sub
            End If
            dba.CommitTrans()
            Response.Write("<script>window.parent.AfterRoleUser();</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            oRole = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Cancel saves nothing and only calls the parent window's AfterRoleUser.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Write("<script>window.parent.AfterRoleUser();</script>")
    End Sub
End Class
