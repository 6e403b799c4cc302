Option Strict Off
Partial Public Class main_userreq
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Holds the database server name resolved on the first load; it is reset to empty there before
    ''' each lookup.
    ''' </summary>
    Private sDBServer As String = ""

    ''' <summary>
    ''' Runs before Page_Load, so the localized captions and validator messages are in place before
    ''' any data binding or validation.
    ''' </summary>
    Protected Sub Page_Init1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        rdoOuter.Text = mRm.GetString("S00319")
        rdoInner.Text = mRm.GetString("S00320")
        rquName.ErrorMessage = mRm.GetString("S00335")
        rquLogin.ErrorMessage = mRm.GetString("S00336")
        rquCom.ErrorMessage = mRm.GetString("S00337")
        rquAddr.ErrorMessage = mRm.GetString("S00338")
        rquTele.ErrorMessage = mRm.GetString("S00339")
        rquDept.ErrorMessage = mRm.GetString("S00340")
        rquEmail.ErrorMessage = mRm.GetString("S00341")
        rguEmail.ErrorMessage = mRm.GetString("S00342")
        sumInfo.HeaderText = mRm.GetString("S00343")
        btnSubmit.Text = mRm.GetString("S00332")
        btnReset.Text = mRm.GetString("S00333")
        btnBack.Text = mRm.GetString("S00334")
    End Sub

    ''' <summary>
    ''' All work happens on the first request only: it picks the return URL and the database server,
    ''' opens the connection, stores it in the session and sets which registration fields are
    ''' visible.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not (IsPostBack) Then
            'e-learning上运行时从book.aspx而来
            If Not (mRm Is Nothing) Then Page.DataBind()

            Dim ReferUrlString As String = ""

            sDBServer = ""

            '=====增加记录server名的代码==========================================
            If Not Request.UrlReferrer Is Nothing Then
                ReferUrlString = Request.UrlReferrer.AbsoluteUri

            End If

            If ReferUrlString <> "" Then

                ' Kept in ViewState so btnBack_Click can still redirect to the referring page on a
                ' postback, when UrlReferrer may no longer point there.
                ViewState("AepUrl") = ReferUrlString

                Dim AepHttpAddress As Object
                AepHttpAddress = Split(ReferUrlString, "/")

                If LCase(AepHttpAddress(UBound(AepHttpAddress, 1))) = "index.aspx" Then
                    If Not Request.Form("txtServerName") Is Nothing Then
                        If Request.Form("txtServerName").Trim() <> "" Then
                            sDBServer = Request.Form("txtServerName").Trim()
                        End If
                    End If
                Else
                    If Not Request.Form("txtServer") Is Nothing Then
                        If Request.Form("txtServer").Trim() <> "" Then
                            sDBServer = Request.Form("txtServer").Trim()
                        End If
                    End If

                End If


            Else
                ViewState("AepUrl") = "../index.aspx"

            End If

#Region "获取server名及dbname"
            '产品使用时，各级服务器同时上传，为了方便客户使用，不管从哪一级上传，都能跳到该级dbserver上-----20060524
            '如无网页上输入的server值有效，则从后台起店的webconfig中取值
            If sDBServer = "" Then
                ' Fallback order for the server is the posted form field, then the "Server"
                ' setting, then the registry value below.
                sDBServer = publicCls.GetSettings("Server", "")
            End If

            '如用户没有输入webconfig中也没有，则通过注册表中中取值
            If sDBServer = "" Then
                Dim AppSetting_Regkey As Microsoft.Win32.RegistryKey
                AppSetting_Regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Cynoren\Excel Server", False)
                If Not AppSetting_Regkey Is Nothing Then
                    ' GetValue returns Object; with Option Strict Off it is converted to String
                    ' implicitly.
                    sDBServer = AppSetting_Regkey.GetValue("DBServer")
                    AppSetting_Regkey.Close()
                End If
                AppSetting_Regkey = Nothing
            End If

            Dim sDBName As String = publicCls.GetSettings("DB", "")

#End Region
            ' Port falls back to "7777" when no "Port" setting exists. Session("conn") is the
            ' value main_left_me checks before it builds its menu.
            ESVbPub.GetThisConn(thisConn, sDBServer, publicCls.GetSettings("Port", "7777"), sDBName)
            Session("conn") = thisConn


            Dim sa As New ESSa10.ESHome
            sa.conn(thisConn.m_state)

            lblInfo.Text = sa.RegPrompt
            '初次登陆单位不能选择内部
            If sa.AutoRegUser Then
                If sa.AllowOuter Then
                    showOuter(True)
                Else
                    showOuter(False)
                    rdoOuter.Visible = False
                    rdoInner.Visible = False
                End If
            Else
                panInfo.Visible = False
            End If
            sa = Nothing


        End If
    End Sub
    Private Sub rdoOuter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoOuter.CheckedChanged
        showOuter(True)
    End Sub
    Private Sub rdoInner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoInner.CheckedChanged
        showOuter(False)
    End Sub
    ''' <summary>
    ''' The two groups are exclusive: outer shows the company, address, zip code and phone rows and
    ''' turns on the email-required validator, while inner shows only the department row.
    ''' </summary>
    Private Sub showOuter(ByVal outer As Boolean)
        tCom.Visible = outer
        tAddr.Visible = outer
        tZipCode.Visible = outer
        tTele.Visible = outer
        tDept.Visible = Not outer
        rquEmail.Visible = outer
    End Sub
    Private Sub sendEmail(ByVal name As String, ByVal email As String)
    End Sub
    Private Sub doError(ByVal errMsg As String)
        ' Writes an inline script that raises a browser alert, with errMsg placed inside single
        ' quotes as given.
        Me.Response.Write("<script language='javaScript'>alert('" & errMsg & "');</script>")
    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        clearAll()
    End Sub

    ''' <summary>
    ''' Empties every input box, the password and attribute boxes included, but leaves the radio
    ''' selection and visible fields as they are.
    ''' </summary>
    Private Sub clearAll()
        txtName.Text = ""
        txtLogin.Text = ""
        txtPwd.Text = ""
        txtCompany.Text = ""
        txtAddress.Text = ""
        txtZipcode.Text = ""
        txtTelePhone.Text = ""
        txtDept.Text = ""
        txtMobile.Text = ""
        txtEmail.Text = ""
        txtattribute.Text = ""
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Uses the URL stored on the first load, either the referrer or "../index.aspx".
        Response.Redirect(CStr(Me.ViewState("AepUrl")))
    End Sub
End Class
