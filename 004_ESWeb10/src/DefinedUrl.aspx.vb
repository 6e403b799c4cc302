' Serves the form that adds or edits an outer link record: name, URL, description, class, show and
' open flags, one parameter row, and a role and department access list. On first load the page
' checks the session connection, admin rights and the workByReplacer flag, then reads the mode
' (AddRs or EditRs) from the query string and, when editing, loads the record through
' ESWCom10.ESOuterLink. Hidden fields carry the link id, class and access data across postbacks,
' and a startup script hands the access data to the client function ShowLinkAcl. On save, SetSave
' validates the fields, builds the parameter string and access list, and calls Add or Update
' depending on whether a link id is held. After a failed check, clearData redraws the access list
' from the submitted hidden fields.
Imports ESBaseWeb.ESWebStud.Net

Partial Class DefinedUrl
    Inherits ESBasePage
    '地址列
    Enum colHeaderText
        ''' <summary>
        ''' The values match the grid cell positions that the code reads: 0 holds the checkbox, 1
        ''' the parameter textbox and 2 the value text.
        ''' </summary>
        colChecked = 0  '选择列
        paraName = 1 '列名
        paraVal = 2 '值列
    End Enum

    Private mhBookDatas As Hashtable '//放找开的书签数据
    ''' <summary>
    ''' Set only when an existing record is loaded on first request; read after the grid is built to
    ''' fill in the parameter row.
    ''' </summary>
    Private mPara As String

    Protected Shadows ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected Shadows ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Runs the session and permission checks before any form setup, and builds the grid on every
    ''' request, so the parameter controls exist before the save handler reads them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '在此处放置用户代码以初始化页面

        If Session("conn") Is Nothing Then
            ' Without a connection in the session, the page shows the error and stops before the
            ' grid is built.
            errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Page.DataBind()
            Exit Sub
        End If


        If Not mRm Is Nothing Then

            Page.DataBind()
        End If

        ' A non-admin user gets an ended response, so nothing further on the page runs.
        If Session("conn") Is Nothing OrElse Not thisConn.m_login.isAdmin Then
            Response.End()
        End If

        If Session("conn") Is Nothing OrElse Session("conn").workByReplacer Then
            Response.End()
        End If
        If Not Page.IsPostBack Then

            ' The client check checkUrlData runs first; returning false cancels the postback, so
            ' SetSave never runs.
            btnSave.Attributes.Add("onclick", "if (!checkUrlData()) return false;")

            ' Both lists hold the same two entries; load and save code treat S00491 as the flag
            ' being set and S00492 as it being cleared.
            cboIsView.Items.Add(mRm.GetString("S00491"))
            cboIsView.Items.Add(mRm.GetString("S00492"))

            cboIsOpen.Items.Add(mRm.GetString("S00491"))
            cboIsOpen.Items.Add(mRm.GetString("S00492"))


            ' An empty sType skips both modes and leaves the form blank.
            If Not Request.QueryString("sType").Trim = "" Then
                hidsType.Value = Request.QueryString("sType").Trim
                ' Clearing hidLinkid makes SetSave take the Add path instead of Update.
                If hidsType.Value = "AddRs" Then
                    hidLinkid.Value = ""
                    hidDridCurPage.Value = ""
                    hidDridSortExp.Value = ""
                    hidRoleIds.Value = ""
                    hidRoleNames.Value = ""
                    hidTmpClassId.Value = ""

                    ' With no list passed, ShowAcl sends empty strings to the client, giving an
                    ' empty access list.
                    ShowAcl()
                ElseIf hidsType.Value = "EditRs" Then
                    ' The id lands in hidLinkid, which later makes SetSave call Update with it; an
                    ' empty id is reported as an error.
                    If Not Request.QueryString("sUrlID").Trim = "" Then
                        hidLinkid.Value = Request.QueryString("sUrlID").Trim
                    Else
                        errWindow.errDebug(Me, 3859, mRm.GetString("S00062"), True)
                        Page.DataBind()
                        Exit Sub
                    End If
                    If Not Request.QueryString("sSendDgridCurPage").Trim = "" Then
                        ' The list page's paging and sort values are URL-decoded and kept in
                        ' hidden fields across postbacks.
                        hidDridCurPage.Value = Server.UrlDecode(Request.QueryString("sSendDgridCurPage").Trim)
                    Else
                        hidDridCurPage.Value = ""
                    End If
                    If Not Request.QueryString("sSendDgridSortExp").Trim = "" Then
                        hidDridSortExp.Value = Server.UrlDecode(Request.QueryString("sSendDgridSortExp").Trim)
                    Else
                        hidDridSortExp.Value = ""
                    End If

                    Dim objOuterLink As New ESWCom10.ESOuterLink
                    objOuterLink.conn(thisConn.m_state)
                    ' CInt throws if sUrlID is not numeric; a failed lookup shows the component's
                    ' own error number and text.
                    If Not objOuterLink.GetOne(1, CInt(hidLinkid.Value)) Then
                        errWindow.errDebug(Me, objOuterLink.errNumber, objOuterLink.errDescription, True)
                        objOuterLink = Nothing
                        Page.DataBind()
                        Exit Sub
                    End If

                    txtRtClass.Text = objOuterLink.ClassName.Trim
                    hidRtClass.Value = objOuterLink.ClassFullName.Trim
                    hidTmpClassId.Value = objOuterLink.ClassId
                    txtUrlName.Text = objOuterLink.name.Trim
                    txtUrlPath.Text = objOuterLink.url.Trim
                    txtUrlDes.Text = objOuterLink.Desc.Trim
                    ' A false flag selects S00492 and a true flag selects S00491, the reverse of
                    ' the mapping used when saving.
                    cboIsView.SelectedValue = IIf(objOuterLink.ifShow = False, mRm.GetString("S00492"), mRm.GetString("S00491"))
                    cboIsOpen.SelectedValue = IIf(objOuterLink.ifOpen = False, mRm.GetString("S00492"), mRm.GetString("S00491"))
                    mPara = objOuterLink.Paras
                    ShowAcl(objOuterLink.Acl)
                    objOuterLink = Nothing
                Else
                    errWindow.errDebug(Me, 3859, mRm.GetString("S00062"), True)
                    Page.DataBind()
                    Exit Sub
                End If
            End If
        End If

        Page.DataBind()
        showGrd()

        ' Only the text before the first "|" is used: Paras "abc|1" fills the textbox with "abc"
        ' and ticks the checkbox; "abc|1||xyz|0" gives the same result, because only one grid row
        ' exists.
        If Not mPara = "" Then
            '初始化参数
            Dim vaDatas() As String
            vaDatas = Split(mPara, "|")

            ' Controls(0) is the checkbox and textbox that showGrd added to the first row.
            CType(grd.Items(0).Cells(0).Controls(0), CheckBox).Checked = True
            CType(grd.Items(0).Cells(1).Controls(0), TextBox).Text = vaDatas(0)

        End If
    End Sub


    ''' <summary>
    ''' Builds a one-row, three-column grid whose third cell shows S00630, then adds a checkbox and
    ''' a textbox to the first two cells; SetSave compares that third cell with S00630 to set the
    ''' parameter's count.
    ''' </summary>
    Private Sub showGrd()
        ' When the grid already has rows, it returns without rebuilding, so the row is built only
        ' once.
        If grd.Items.Count > 0 Then
            Exit Sub
        End If
        Dim dt As New DataTable
        With dt
            .Columns.Add(New DataColumn(mRm.GetString("S00426"), GetType(System.String)))
            .Columns.Add(New DataColumn(mRm.GetString("S00631"), GetType(System.String)))
            .Columns.Add(New DataColumn(mRm.GetString("S00632"), GetType(System.String)))
            Dim drow As DataRow = dt.NewRow()
            drow.Item(2) = mRm.GetString("S00630")
            dt.Rows.Add(drow)
        End With
        Dim dv As New DataView(dt)
        With grd
            .DataSource = dv
            .CellPadding = 3
            .CellSpacing = 0
            .DataBind()
            .Items(0).Cells(0).Width = Unit.Parse("80")
            .Items(0).Cells(1).Width = Unit.Parse("179")
            .Items(0).Cells(2).Width = Unit.Parse("179")
        End With

        ' The controls are added after DataBind so binding does not replace them; the other code
        ' reads them by Controls(0).
        Dim chk As New CheckBox

        grd.Items(0).Cells(0).Controls.Add(chk)

        Dim txt As New TextBox
        grd.Items(0).Cells(1).Controls.Add(txt)
    End Sub

    ''' <summary>
    ''' Joins the access entries, whose collection index starts at 1: role ids and names with ",",
    ''' department lists with "|". For example, roles 3 and 5 with departments "1,2" and "4" give
    ''' "3,5" and "1,2|4". The role values go to hidden fields, and all four strings go to the
    ''' client in a ShowLinkAcl call.
    ''' </summary>
    Private Sub ShowAcl(Optional ByVal linkAcl As ESWCom10.ESOuterLinkAcl = Nothing)
        Dim sDeptId As String
        Dim sDeptName As String
        Dim sscript As String

        Dim i As Integer
        Dim aclItem As ESWCom10.CESType_OuterLinkAci

        Dim mRoleId As String
        Dim mRoleName As String

        If Not linkAcl Is Nothing Then
            If linkAcl.Count > 0 Then
                '有权限
                For i = 1 To linkAcl.Count
                    aclItem = linkAcl.Item(i)
                    If i = 1 Then
                        mRoleId = aclItem.roleId
                        mRoleName = aclItem.roleName
                        sDeptId = aclItem.deptIds
                        sDeptName = aclItem.deptNames
                    Else
                        mRoleId = mRoleId & "," & aclItem.roleId
                        mRoleName = mRoleName & "," & aclItem.roleName
                        sDeptId = sDeptId & "|" & aclItem.deptIds
                        sDeptName = sDeptName & "|" & aclItem.deptNames
                    End If
                Next
            End If
        End If
        hidRoleIds.Value = mRoleId
        hidRoleNames.Value = mRoleName
        sscript = ""
        sscript = "<SCRIPT LANGUAGE=javascript>"
        sscript = sscript + "ShowLinkAcl('" + EncodeJsString(mRoleId) + "','" + EncodeJsString(mRoleName) + "','" + EncodeJsString(sDeptId) + "','" + EncodeJsString(sDeptName) + "');"
        sscript = sscript + "</" & "SCRIPT>"
        ' The fixed key "sJobScript" means a second registration in the same request is ignored.
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "sJobScript", sscript)

    End Sub

    Private Shared Function EncodeJsString(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Dim sb As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            If AscW(c) < 128 AndAlso Char.IsLetterOrDigit(c) Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(AscW(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SetSave()
    End Sub

    ''' <summary>
    ''' Checks the name, show flag, roles and parameter row in that order, then fills the link
    ''' object, attaches the access list and either adds or updates it. Each failure first calls
    ''' clearData so the access list is redrawn with the error.
    ''' </summary>
    Private Sub SetSave()
        Dim mClass As String
        Dim mUrlName As String
        Dim mUrlPath As String
        Dim mDes As String
        Dim mIsView As String
        Dim mIsOpen As String
        Dim sParas As String
        Dim lId As Integer ''类别ID
        Dim vaTmp() As String
        Dim i As Integer
        Dim lCount As Integer
        Dim sTemp As String

        Dim objOuterLink As ESWCom10.ESOuterLink


        mClass = hidRtClass.Value
        mUrlName = txtUrlName.Text.Trim
        mUrlPath = txtUrlPath.Text.Trim
        mDes = txtUrlDes.Text.Trim
        mIsView = cboIsView.SelectedValue.Trim
        mIsOpen = cboIsOpen.SelectedValue.Trim

        sParas = ""

        ' An empty class id becomes 0; otherwise the string is converted to Integer implicitly.
        If hidTmpClassId.Value = "" Then
            lId = 0
        Else
            lId = hidTmpClassId.Value.Trim
        End If
        ' hidRtClass holds the full class path separated by commas, and its last part becomes the
        ' class name: "A,B,C" gives "C".
        If Not mClass = "" Then
            If mClass.IndexOf(",") >= 0 Then
                vaTmp = mClass.Split(","c)
                i = UBound(vaTmp)
                mClass = vaTmp(i)
            End If
        End If

        If mUrlName.Equals("") Then
            clearData()
            errWindow.errDebug(Me, 3859, mRm.GetString("S00469"), True)
            Exit Sub
        End If

        If mIsView.Equals("") Then
            clearData()
            errWindow.errDebug(Me, 3859, mRm.GetString("S00471"), True)
            Exit Sub
        End If

        If hidRoleIds.Value.Equals("") Then
            clearData()
            errWindow.errDebug(Me, 3859, mRm.GetString("S00472"), True)
            Exit Sub
        End If

        If grd.Items.Count > 0 Then

            For i = 0 To grd.Items.Count - 1

                If CType(grd.Items(i).Cells(0).Controls(0), CheckBox).Checked Then

                    If CType(grd.Items(i).Cells(1).Controls(0), TextBox).Text = "" Then
                        clearData()
                        errWindow.errDebug(Me, 3859, mRm.GetString("S00638"), True)
                        Exit Sub
                    End If

                    ' lCount is 1 when the third cell still shows S00630; otherwise it stays 0.
                    If grd.Items(i).Cells(2).Text.Trim = mRm.GetString("S00630") Then
                        lCount = 1
                    End If

                    sTemp = CType(grd.Items(i).Cells(1).Controls(0), TextBox).Text & "|" & lCount

                    ' A ticked row with text "id" gives sParas "id|1"; further rows would be
                    ' joined with "||".
                    sParas = IIf(sParas = "", sTemp, sParas & "||" & sTemp)

                End If
            Next
        End If

        objOuterLink = New ESWCom10.ESOuterLinkClass
        objOuterLink.conn(thisConn.m_state)

        With objOuterLink
            .name = mUrlName
            .url = mUrlPath
            .Desc = mDes
            .ClassId = lId
            .ClassName = mClass
            .ClassFullName = hidRtClass.Value
            ' The flag is 1 only when the S00491 entry is selected.
            .ifShow = IIf(mIsView = mRm.GetString("S00491"), 1, 0)
            .ifOpen = IIf(mIsOpen = mRm.GetString("S00491"), 1, 0)
            .CreUid = thisConn.m_state.userId
            .CreUName = thisConn.m_state.userName
            ' The creator fields and time are set on both add and update.
            .CreTime = Now()
            .Paras = sParas
        End With

        Dim sRoleIds As String
        Dim sDeptIds As String

        ' hidRoles holds entries separated by ":", each "roleId|roleName"; hidDepts matches entry
        ' for entry with "deptIds|deptNames", for example "3|A:5|B" and "1,2|X,Y:4|Z".
        sRoleIds = hidRoles.Value.Trim
        sDeptIds = hidDepts.Value.Trim

        If Not sRoleIds = "" Then

            Dim aclList As ESWCom10.ESOuterLinkAcl
            aclList = New ESWCom10.ESOuterLinkAclClass

            Dim vaRoles() As String
            Dim vaDepts() As String

            Dim vaRole() As String
            Dim vaDept() As String

            Dim j As Integer

            Dim aclItem As ESWCom10.CESType_OuterLinkAci

            vaRoles = Split(sRoleIds, ":")
            vaDepts = Split(sDeptIds, ":")
            For j = 0 To vaRoles.Length - 1
                vaRole = Split(vaRoles(j), "|")
                vaDept = Split(vaDepts(j), "|")

                With aclItem
                    ' An empty role id is stored as 0.
                    If vaRole(0).Trim = "" Then
                        .roleId = 0
                    Else
                        .roleId = CInt(vaRole(0).Trim)
                    End If
                    .roleName = vaRole(1).Trim
                    .deptIds = vaDept(0).Trim
                    .deptNames = vaDept(1).Trim
                End With

                aclList.Add(aclItem)
            Next
            ' The access list is attached only when roles were submitted.
            objOuterLink.Acl = aclList
        End If

        ' An empty link id means a new record (Add); otherwise the record with that id is updated.
        If hidLinkid.Value = "" Then
            If Not objOuterLink.Add Then
                clearData()
                errWindow.errDebug(Me, objOuterLink.errNumber, objOuterLink.errDescription, True)
                objOuterLink = Nothing
                Exit Sub
            End If
        Else
            If Not objOuterLink.Update(CInt(hidLinkid.Value)) Then
                clearData()
                errWindow.errDebug(Me, objOuterLink.errNumber, objOuterLink.errDescription, True)
                objOuterLink = Nothing
                Exit Sub
            End If
        End If
        Response.Write("<script>alert('" & mRm.GetString("S00146") & "');</script>")
        ' The follow-up script depends on the mode: AddRs calls IsAddNextRecord and EditRs calls
        ' GoDefinedUrlList. Any other mode reports an error after the save has already run.
        If hidsType.Value = "AddRs" Then
            Dim sScript As String
            sScript = ""
            sScript = "<SCRIPT LANGUAGE=javascript>"
            sScript = sScript + " IsAddNextRecord();"
            sScript = sScript + "</" & "SCRIPT>"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "sScript", sScript)
        ElseIf hidsType.Value = "EditRs" Then
            Dim sScript As String

            sScript = ""
            sScript = "<SCRIPT LANGUAGE=javascript>"
            sScript = sScript + "GoDefinedUrlList();"
            sScript = sScript + "</" & "SCRIPT>"
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "sScript", sScript)
        Else
            objOuterLink = Nothing
            errWindow.errDebug(Me, 3859, mRm.GetString("S00062"), True)
            Exit Sub
        End If
        objOuterLink = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds the access display from the submitted hidRoles and hidDepts, so a rejected save
    ''' still shows the user's choices. With no roles, it clears every access hidden field and shows
    ''' an empty list.
    ''' </summary>
    Private Sub clearData()
        Dim sRoles As String
        Dim sDepts As String

        sRoles = hidRoles.Value
        sDepts = hidDepts.Value

        If sRoles = "" Then
            hidRoleIds.Value = ""
            hidRoleNames.Value = ""
            hidDeptIds.Value = ""
            hidDeptNames.Value = ""
            hidRoles.Value = ""
            hidDepts.Value = ""

            ShowAcl()
        Else
            Dim linkAcl As ESWCom10.ESOuterLinkAcl
            linkAcl = New ESWCom10.ESOuterLinkAclClass


            Dim vaRole, vaDepts, vaDept, vaRoles As Object
            Dim j As Integer
            Dim aclItem As ESWCom10.CESType_OuterLinkAci
            ' The entries are split by ":" and then by "|" as in SetSave, but here each part is
            ' assigned through late binding with implicit conversion, and an empty role id is not
            ' mapped to 0.
            vaRoles = sRoles.Split(":"c)
            vaDepts = sDepts.Split(":"c)
            For j = 0 To UBound(vaRoles)
                vaRole = Split(vaRoles(j), "|")
                vaDept = Split(vaDepts(j), "|")

                aclItem.roleId = vaRole(0)
                aclItem.roleName = vaRole(1)
                aclItem.deptIds = vaDept(0)
                aclItem.deptNames = vaDept(1)

                linkAcl.Add(aclItem)
            Next
            ShowAcl(linkAcl)
        End If
    End Sub
End Class
