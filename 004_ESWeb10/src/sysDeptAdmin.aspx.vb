Imports ESBase
Imports System.Web.UI.WebControls

''' <summary>
''' Shows users who hold the "Dept Admin" role in a grid and lets the operator tick which of them
''' administer one department. The department id and name are kept in ViewState between postbacks.
''' </summary>
Public Class sysDeptAdmin
    Inherits ESBasePage

    ''' <summary>
    ''' All work runs on the first request only. Postbacks rely on the grid's view state, so
    ''' btnOk_Click reads the rows and checkboxes built here by showData.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not IsPostBack Then
            If Session ("conn") is nothing then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
                exit sub
            end if
            if not mRm is nothing then
                page.DataBind
            end if
            InitData()
            ' InitData stores "" for a missing parameter, so if either deptId or deptName is
            ' absent the grid is never filled.
            If ViewState("deptId") = "" Or ViewState("deptName") = "" Then Exit Sub
            showData()
        End If
    End Sub
    ''' <summary>
    ''' Copies deptId and the decoded deptName into ViewState. A missing value becomes "", so later
    ''' comparisons against "" never see Nothing.
    ''' </summary>
    Private Sub InitData()
        If Request.QueryString("deptId") IsNot Nothing Then
            ViewState("deptId") = Request.QueryString("deptId")
        Else
            ViewState("deptId") = ""
        End If
        If Request.QueryString("deptName") IsNot Nothing Then
            ViewState("deptName") = Server.UrlDecode(Request.QueryString("deptName"))
        Else
            ViewState("deptName") = ""
        End If
        ' The textbox takes the query-string value directly, not the UrlDecode'd copy in
        ' ViewState.
        txtName.Value = Request.QueryString("deptName")
        txtName.Disabled = True
    End Sub
    ''' <summary>
    ''' Builds a three-column table of department admins and binds it to grd. It then pre-checks
    ''' each row whose id appears in the department's comma-separated admin list returned by
    ''' GetAdmin.
    ''' </summary>
    Private Sub showData()
        Dim i As Integer
        Dim objUsers As New ESSa10.ESUsers
        Dim objDept As New ESSa10.ESDept
        Dim filterUser As New ESSa10.CESType_FilterUser
        Dim row As DataRow
        Dim admin As String
        Dim dt As New DataTable()
        Try
            objUsers.conn(thisConn.m_state)
            ' The role-name filter narrows the load, but the loop below still keeps only users
            ' whose isDeptAdmin flag is set.
            filterUser.roleName = "Dept Admin"
            objUsers.setFilter(filterUser)
            If Not objUsers.GetAll Then
                errWindow.errDebug(Me, objUsers.errNumber, objUsers.errDescription, True)
                Exit Sub
            End If
            With dt
                .Columns.Add(New Data.DataColumn("id", GetType(String)))
                .Columns.Add(New Data.DataColumn("name", GetType(String)))
                .Columns.Add(New Data.DataColumn("dept", GetType(String)))
            End With
            ' The users collection is 1-based, hence the loop runs 1 To Count.
            For i = 1 To objUsers.Count
                Dim objUser As ESSa10.ESUser
                objUser = objUsers.Item(i)
                If objUser.isDeptAdmin Then
                    row = dt.NewRow()
                    row(0) = objUser.Id
                    row(1) = objUser.Name
                    row(2) = objUser.deptName
                    dt.Rows.Add(row)
                End If
                objUser = Nothing
            Next 
            Dim dtv As New DataView(dt)
            With grd
                .CellPadding = 0
                .CellSpacing = 0
                .Width = Unit.Parse("98%")
                .HeaderStyle.BackColor = Drawing.Color.FromName("#c9d7e4")
                .HeaderStyle.Height = Unit.Parse("24px")
                .DataSource = dtv
                ' The handler is attached before DataBind so it runs for every item created by the
                ' bind, the header included.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
            End With
            objDept.conn(thisConn.m_state)
            admin = objDept.GetAdmin(ViewState("deptId"))
            ' An empty admin list leaves every box unchecked.
            If admin = "" Then Exit Sub
            Dim sId As String
            With grd
                For i = 0 To .Items.Count - 1
                    ' Cell 1 holds the id label and cell 0 the checkbox, both at control index 1.
                    ' This code and btnOk_Click depend on that template layout.
                    sId = CType(.Items(i).Cells(1).Controls(1), Label).Text
                    ' Wrapping both strings in commas makes the match whole-token. With admin
                    ' "3,12" and sId "1", ",3,12," does not contain ",1,", so user 1 stays
                    ' unchecked.
                    If InStr("," + admin + ",", "," + sId + ",") > 0 Then
                        CType(.Items(i).Cells(0).Controls(1), CheckBox).Checked = True
                    End If
                Next
            End With
        Catch e As Exception
            errWindow.errDebug(Me, -3001, e.Message, True)
            Exit Sub
        Finally
            objUsers = Nothing
            objDept = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Hides the id column (cell 1) on each item and fixes the checkbox column at 40 units wide.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs)
        e.Item.Cells(1).Style.Add("display", "none")
        e.Item.Cells(0).Width = Unit.Parse("40")
    End Sub
    ''' <summary>
    ''' Collects the ids of checked rows into a comma list, stores it through SetAdmin for the
    ''' ViewState department, then calls AfterDeptAdmin in the parent window.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim i As Integer
        Dim objDept As New ESSa10.ESDept
        Dim id, strId As String
        Try
            objDept.conn(thisConn.m_state)
            Dim chk As CheckBox
            For i = 0 To grd.Items.Count - 1
                id = CType(grd.Items(i).Cells(1).Controls(1), Label).Text
                chk = New CheckBox()
                chk = CType(grd.Items(i).Cells(0).Controls(1), CheckBox)
                If chk.Checked Then
                    ' Each id gets a leading comma, and Mid(strId, 2) strips the first one. For
                    ' example, ",4,9" becomes "4,9", and with nothing checked an empty string is
                    ' passed.
                    strId += "," + id
                End If
            Next
            strId = Mid(strId, 2)
            objDept.SetAdmin(strId, ViewState("deptId"))
            ' SetAdmin's outcome is judged from errDescription rather than a return value.
            If objDept.errDescription <> "" Then
                errWindow.errDebug(Me, objDept.errNumber, objDept.errDescription, True)
                Exit Sub
            End If
            Response.Write("<script>window.parent.AfterDeptAdmin();</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
            Exit Sub
        Finally
            objDept = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Cancel saves nothing; it only calls the same parent-window callback as a successful save.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Write("<script>window.parent.AfterDeptAdmin();</script>")
    End Sub
End Class
