' Fills the lstUsers list with users who belong to given departments or roles, for a selection
' dialog. On the first request InitData copies the query parameters into ViewState, replacing a
' missing one with an empty string. The p flag then picks showDeptUsers for Dept or showRoleUsers
' for Role; any other value leaves the list empty. Both methods skip the logged-in user when s is
' 1, and add a user only if no item with the same display name exists, so two different users
' sharing a name appear once.
Imports alrelio.esWeb10
Imports dhRichClient3
Imports System.Web.Security
Imports dhCommonClient

Partial Public Class SelGrid
    Inherits ESBasePage
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        ' Resolves the page's data-binding expressions only when mRm is set.
        If mRm IsNot Nothing Then Page.DataBind()
        If Not Page.IsPostBack() Then
            Call InitData()

            '部门、角色赋值用户，传入的ids是由unid组成的字符串
            If ViewState("DRflag") = "Dept" Then
                Call showDeptUsers()
            ElseIf ViewState("DRflag") = "Role" Then
                Call showRoleUsers()
            End If
        End If
    End Sub
    Private Sub InitData()
        '部门或角色ID
        ViewState("ids") = IIf(Request.QueryString("u") Is Nothing, "", Request.QueryString("u"))
        '部门="Dept",角色="Role"标志
        ViewState("DRflag") = IIf(Request.QueryString("p") Is Nothing, "", Request.QueryString("p"))
        '当部门角色赋值用户时，是否只赋本部门选中用户m=5,all为全部用户
        ViewState("selDept") = IIf(Request.QueryString("m") Is Nothing, "", Request.QueryString("m"))
        'n=0选择全部用户，n=1只选择角色所属部门中的用户
        ViewState("selAllUsers") = IIf(Request.QueryString("n") Is Nothing, "", Request.QueryString("n"))
        's=1，不含自己
        ViewState("sExceptCom") = IIf(Request.QueryString("s") Is Nothing, "", Request.QueryString("s"))
        'rtId==选择角色时，传入岗位分类的ID
        ViewState("rtId") = IIf(Request.QueryString("r") Is Nothing, "", Request.QueryString("r"))
    End Sub
    Private Sub showDeptUsers()
        Dim thisUsers As ESSa10.ESUsers
        thisUsers = New ESSa10.ESUsersClass

        Dim thisIds As String
        Dim index As Integer

        ' Here ids holds department ids, compared against each user's deptId.
        thisIds = ViewState("ids")

        Try
            thisUsers.conn(thisConn.m_state)
            thisUsers.GetAllInUsers(Session("AssignedUsers"), Nothing)
            '数据匹配出来
            If thisUsers.Count = 0 Then
                Exit Sub
            End If
            ' The user collection is indexed from 1 to Count.
            For index = 1 To thisUsers.Count
                Dim thisUser As ESSa10.ESUser
                thisUser = thisUsers.Item(index)
                '沒有登錄本身、和指定带入部门為選定避免重複
                If Not (ViewState("sExceptCom") = "1" And thisUser.Id = thisConn.m_state.userId) Then
                    ' Both sides are wrapped in commas to match whole ids: with ids 4,7 a user in
                    ' department 7 matches ",7," while one in department 17 does not.
                    If InStr("," & thisIds & ",", "," & CStr(thisUser.deptId) & ",") > 0 Then
                        If lstUsers.Items.FindByText(thisUser.Name) Is Nothing Then
                            lstUsers.Items.Add(New ListItem(CStr(thisUser.Name), thisUser.Id))
                        End If
                    End If
                End If

                thisUser = Nothing
            Next

        Catch ex As Exception
            ' Any failure is rethrown as a new exception whose message is the full text of the
            ' original, including its stack trace.
            Throw New Exception(ex.ToString)
        Finally
            thisUsers = Nothing
        End Try
    End Sub
    Private Sub showRoleUsers()
        Dim thisUsers As ESSa10.ESUsers
        Dim thisIds As String
        Dim index As Integer
        Dim index_1 As Integer
        thisIds = ViewState("ids")
        If thisIds = "" Then Exit Sub
        '判斷選全部部門或指定部門
        Dim laDept As Integer
        ' An empty or "all" value sets laDept to 0, meaning no department filter; any other value
        ' is converted to an Integer, so a non-numeric one throws here.
        If ViewState("selDept") = "" Or ViewState("selDept") = "all" Then
            laDept = 0
        Else
            laDept = ViewState("selDept")
        End If
        Try
            ' Each comma-separated role id is converted with CInt and queried with a fresh
            ' collection, together with the post category id from r.
            Dim ids() As String = thisIds.Split(",")
            For index = 0 To UBound(ids)
                thisUsers = New ESSa10.ESUsersClass
                thisUsers.conn(thisConn.m_state)
                thisUsers.GetAllInRole(CInt(ids(index)), ViewState("rtId"))
                If thisUsers.Count = 0 Then
                    Continue For
                End If
                For index_1 = 1 To thisUsers.Count
                    Dim thisUser As ESSa10.ESUser = thisUsers.Item(index_1)
                    If Not (ViewState("sExceptCom") = "1" And thisUser.Id = thisConn.m_state.userId) Then
                        ' The name check runs across all roles, so a user in both role 2 and role
                        ' 5 is listed once.
                        If lstUsers.Items.FindByText(thisUser.Name) Is Nothing Then
                            If laDept = 0 Then
                                lstUsers.Items.Add(New ListItem(CStr(thisUser.Name), thisUser.Id))
                            ElseIf laDept = thisUser.deptId Then
                                lstUsers.Items.Add(New ListItem(CStr(thisUser.Name), thisUser.Id))
                            End If
                        End If
                    End If
                    thisUser = Nothing
                Next
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        Finally
            thisUsers = Nothing
        End Try
    End Sub
End Class
