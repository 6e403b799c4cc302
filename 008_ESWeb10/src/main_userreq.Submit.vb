Option Strict Off

Partial Public Class main_userreq
    ''' <summary>
    ''' 提交注册申请：交给服务器保存，待管理员审核后开通（见 ESHome.RegPrompt）；只交所选用户类型显示的栏目。
    ''' 出错时提示原因，成功后通知申请人并清空表单。
    ''' </summary>
    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        Dim sa As New ESSa10.ESHome
        sa.conn(thisConn.m_state)
        ' The prompt is set first so it stays on the page when validation fails or the server
        ' refuses the request.
        lblInfo.Text = sa.RegPrompt
        If Not Page.IsValid Then Exit Sub
        ' Fields whose row is hidden for the chosen user type are sent as empty strings, and the
        ' outer-user flag is True only when that option is both visible and checked.
        If Not sa.RegUser(rdoOuter.Visible AndAlso rdoOuter.Checked, txtName.Text.Trim, txtLogin.Text.Trim, txtPwd.Text, IIf(tCom.Visible, txtCompany.Text.Trim, ""),
                          IIf(tAddr.Visible, txtAddress.Text.Trim, ""), IIf(tZipCode.Visible, txtZipcode.Text.Trim, ""), IIf(tTele.Visible, txtTelePhone.Text.Trim, ""),
                          IIf(tDept.Visible, txtDept.Text.Trim, ""), txtMobile.Text.Trim, txtEmail.Text.Trim, txtattribute.Text.Trim) Then
            doError(sa.errDescription)
            Exit Sub
        End If
        ' The mail and the clearing happen only after the server accepted the request; the success
        ' text replaces the prompt last.
        sendEmail(txtName.Text.Trim, txtEmail.Text.Trim)
        clearAll()
        lblInfo.Text = mRm.GetString("S00344")
    End Sub
End Class
