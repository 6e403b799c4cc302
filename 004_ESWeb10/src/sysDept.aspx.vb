''' <summary>
''' Lets a user edit an existing department or create a new one, inside a frame whose parent page
''' receives the result. On the first load, InitData copies the query-string values into ViewState
''' and showData reads them to fill the form from the department store; postbacks rely on that
''' ViewState instead. btnOk_Click validates the form, loads the existing record when editing and
''' saves it with the form values. The OK and Cancel handlers each report back to the parent window
''' by calling ReturnDeptsSet with true or false.
''' </summary>
Public Class sysDept
    Inherits ESBasePage

    Protected WithEvents txtNo As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtName As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSuperDept As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnSelectDept As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents chkOrg As System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnOk As System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Carries the parent department id, since the parent-name textbox is disabled and shows only a
    ''' name.
    ''' </summary>
    Protected WithEvents hidSuperId As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidIsOuter As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Without a connection in the session, nothing on the page can reach the department store,
        ' so loading stops after the error.
        If Me.Session("conn") Is Nothing Then
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Exit Sub
        End If
        If IsNothing(mRm) = False Then Page.DataBind()

        ' Only the first request reads the query string; postbacks keep the values already stored
        ' in ViewState.
        If IsPostBack = False Then
            InitData()
            showData()
        End If
    End Sub

    '初始化页面
    Private Sub InitData()
        ' Every missing query key is stored as an empty string, so later comparisons with "" and
        ' "1" never meet Nothing. The department and parent names are URL-decoded; the ids and the
        ' isOuter flag are stored as received.
        If Not (Request.QueryString("dept") Is Nothing) Then
            ViewState("dept") = Server.UrlDecode(Request.QueryString("dept"))
        Else
            ViewState("dept") = ""
        End If
        If Not (Request.QueryString("isOuter") Is Nothing) Then
            ViewState("isOuter") = Request.QueryString("isOuter")
        Else
            ViewState("isOuter") = ""
        End If
        If Not (Request.QueryString("superDeptId") Is Nothing) Then
            ViewState("superDeptId") = Request.QueryString("superDeptId")
        Else
            ViewState("superDeptId") = ""
        End If
        If Not (Request.QueryString("superDeptName") Is Nothing) Then
            ViewState("superDeptName") = Server.UrlDecode(Request.QueryString("superDeptName"))
        Else
            ViewState("superDeptName") = ""
        End If
        txtSuperDept.Value = CStr(ViewState("superDeptName"))
        hidSuperId.Value = CStr(ViewState("superDeptId"))
        ' The parent name cannot be typed; it is changed only through hidSuperId, together with
        ' the select button.
        txtSuperDept.Disabled = True
        If Not (Request.QueryString("isOuter") Is Nothing) Then
            hidIsOuter.Value = Request.QueryString("isOuter")
        Else
            hidIsOuter.Value = ""
        End If
    End Sub

    '显示部门
    Private Sub showData()
        Dim objDept As ESSa10.ESDept = New ESSa10.ESDept
        Dim objHome As ESSa10.ESHome = New ESSa10.ESHome
        Dim superDeptId As Integer
        Try
            objHome.conn(thisConn.m_state)
            ' An isOuter value of exactly "1" locks the organisation checkbox.
            If Me.ViewState("isOuter") = "1" Then
                chkOrg.Enabled = False
            End If
            ' A non-empty dept means edit mode. Two lookups follow: by name to get the record's
            ' own fields and its superId, then by that id to get the parent's name. For example,
            ' dept "Sales" with superId 5 shows the name of the record whose id is 5.
            If Me.ViewState("dept") <> "" Then
                txtName.Value = Me.ViewState("dept")
                objDept.conn(thisConn.m_state)
                If objDept.GetOne(ESSa10.ESDeptField.esName, Me.ViewState("dept")) = False Then
                    errWindow.errDebug(Me, objDept.errNumber, objDept.errDescription, True)
                    Exit Sub
                Else
                    superDeptId = objDept.superId
                    txtNo.Value = objDept.no
                    chkOrg.Checked = objDept.isOrg
                    hidSuperId.Value = CStr(superDeptId)
                End If
                ' The parent lookup uses a new ESDept instance rather than reusing the one already
                ' holding the department.
                objDept = Nothing
                objDept = New ESSa10.ESDept
                objDept.conn(thisConn.m_state)
                If objDept.GetOne(ESSa10.ESDeptField.esID, superDeptId) = False Then
                    errWindow.errDebug(Me, objDept.errNumber, objDept.errDescription, True)
                    Exit Sub
                Else
                    txtSuperDept.Value = objDept.Name
                End If

            End If
            ' Users who are neither admin nor department admin can view the form but cannot save
            ' or change the parent.
            If Not (thisConn.m_login.isAdmin Or thisConn.m_login.isDeptAdmin) Then
                btnOk.Enabled = False
                btnSelectDept.Disabled = True
            End If
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            objDept = Nothing
            objHome = Nothing
        End Try
    End Sub
    '处理部门
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim objQuery As New ESSa10.ESDept
        Dim strError As String
        Try
            If Valid() = False Then Exit Sub
            With objQuery
                .conn(thisConn.m_state)
                ' The record is found by the name originally passed in, not by txtName, so a
                ' rename still reaches the stored row; with no name, a blank new record is saved.
                If Me.ViewState("dept") <> "" Then
                    If .GetOne(ESSa10.ESDeptField.esName, Me.ViewState("dept")) = False Then
                        errWindow.errDebug(Me, objQuery.errNumber, objQuery.errDescription, True)
                        Exit Sub
                    End If
                End If
                .Name = txtName.Value
                .no = txtNo.Value
                ' An empty hidden id is saved as parent 0.
                If hidSuperId.Value = "" Then
                    .superId = 0
                Else
                    .superId = hidSuperId.Value
                End If
                .IsOuter = (Me.ViewState("isOuter") = "1")
                .isOrg() = chkOrg.Checked
                ' Uniqueness is checked after all form values are assigned and before Save, which
                ' is skipped on a clash.
                If .checkUnique(strError) = False Then
                    errWindow.errDebug(Me, -3001, strError, True)
                    Exit Sub
                End If

                If .Save(Nothing) = False Then
                    errWindow.errDebug(Me, objQuery.errNumber, objQuery.errDescription, True)
                    Exit Sub
                End If
            End With
            ' Reports success to the parent frame only after Save returns True.
            Response.Write("<script>window.parent.ReturnDeptsSet(true);</script>")
        Catch ex As Exception
            errWindow.errDebug(Me, -3001, ex.Message, True)
        Finally
            objQuery = Nothing
        End Try
    End Sub
    '检查数据
    Private Function Valid() As Boolean
        ' Both the number and the name are required after trimming, so "  " counts as empty.
        If txtNo.Value.Trim = "" Or txtName.Value.Trim = "" Then
            errWindow.errDebug(Me, 690, mRm.GetString("S00690"), True)
            Valid = False
            Exit Function
        End If
        Valid = True
    End Function
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Response.Write("<script>window.parent.ReturnDeptsSet(false);</script>")
    End Sub
End Class
