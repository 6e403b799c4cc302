Imports ESCore
Imports ESSa10
Imports ESBP
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Web page that lists the items held by the user named in the query string and lets each item be
''' passed to one of the users picked into the hidden fields; a LinkButton postback rebuilds the
''' grid, and the OK button does the handover row by row.
''' </summary>
Public Class sysHandOverJob
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblTab1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tdTab1 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblTab2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tdTab2 As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents txtFromName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtToName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnSelDept As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tab1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents grd As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents divRoles As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents tab2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents btnOk As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents refreshSelf As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Holds the source user id copied from ViewState in InitData.
    ''' </summary>
    Protected WithEvents hidId As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Comma-separated ids that pair by position with the names in hidUserNames; showGrid splits
    ''' both lists and matches entry n of one to entry n of the other.
    ''' </summary>
    Protected WithEvents hidUserIds As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hidUserNames As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set by showGrid to 1 or 0 from home.AllowOuter, so the value is only current after a call to
    ''' showGrid.
    ''' </summary>
    Protected WithEvents hidOuter As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

#Region " Web 窗体设计器生成的代码 "

    ''' <summary>
    ''' Style settings reloaded from Session on every request, postbacks included, because the field
    ''' is not kept between requests; DataStyleSet, grid_itemDataBound and the row striping all read
    ''' it, so it must be set before showGrid runs.
    ''' </summary>
    Private thisstyle As inc.styleInfo

#End Region

    '''<summary>
    '''应用程序的 Profile 对象。
    '''</summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''获取应用程序实例的强类型表示形式。
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Setup runs only on the first request; postbacks rely on ViewState for userId and the grid,
    ''' and on the button handlers.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        thisstyle = Session("GridStyleStructure")

        If Not IsPostBack Then

            ' Page.DataBind is skipped when mRm is Nothing.
            If Not (mRm Is Nothing) Then
                Page.DataBind()
            End If

            ' Without a connection in Session, an error is shown with code 3859 and neither
            ' InitData nor showGrid runs, so the grid stays empty.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, 3859, mRm.GetString("S00272"), True)
            Else
                InitData()          '初始化数据	
                showGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the query parameters into ViewState so that showGrid and btnOk_Click read userId from
    ''' ViewState on later postbacks; a missing parameter becomes an empty string, and userName is
    ''' URL-decoded first.
    ''' </summary>
    Private Sub InitData()

        If Request.QueryString("userId") IsNot Nothing Then
            ViewState("userId") = Request.QueryString("userId")
        Else
            ViewState("userId") = ""
        End If

        If Request.QueryString("userName") IsNot Nothing Then
            ViewState("userName") = Server.UrlDecode(Request.QueryString("userName"))
        Else
            ViewState("userName") = ""
        End If

        '第一个标签
        tab2.Style.Add("display", "none")

        ' The first tab stays visible and the second is hidden until showGrid finds target names.
        hidId.Value = ViewState("userId")
        txtFromName.Text = ViewState("userName")

        ' Both name boxes are read-only to the user; txtToName is filled only from hidUserNames in
        ' showGrid.
        txtFromName.Enabled = False
        txtToName.Enabled = False
        txtDesc.Text = mRm.GetString("S00708")
        txtDesc.TextMode = TextBoxMode.MultiLine
        txtDesc.Wrap = True

    End Sub

    ''' <summary>
    ''' Loads the source user's items into a two-column table, binds the grid, fills each row's
    ''' drop-down with the chosen target users, picks the visible tab, disables input when there are
    ''' no rows and applies striping. It is called on first load and from refreshSelf_Click.
    ''' </summary>
    Private Sub showGrid()

        Dim tmpDt As New Data.DataTable
        Dim tmpRow As Data.DataRow

        '创建一个ESTmps类，用来操作数据库
        Dim tmps As New ESCore.ESTmps
        Dim home As New ESSa10.ESHome

        With tmpDt
            .Columns.Add(New Data.DataColumn("tmpId", GetType(System.String)))
            .Columns.Add(New Data.DataColumn("tmpName", GetType(System.String)))
        End With

        ' Mirrors whatever hidUserNames posted back, so a refresh shows the newly chosen targets.
        txtToName.Text = hidUserNames.Value

        Try
            Dim filter As CESType_FilterTmp
            Dim i As Integer

            home.Conn(thisConn.m_state)
            ' IIf evaluates both branches, which is harmless here because they are constants.
            hidOuter.Value = IIf(home.AllowOuter, 1, 0)

            tmps.Conn(thisConn.m_state)

            ' Restricts the query to the source user's items; the filter has to be set before
            ' GetAll.
            filter.userId = ViewState("userId")
            filter.hasData = -1
            tmps.setFilter(filter)

            ' On failure the error is shown and the method exits; the Finally block still releases
            ' tmps and home.
            If Not tmps.GetAll() Then
                errWindow.errDebug(Me, tmps.errNumber, tmps.errDescription, True)
                Exit Sub
            End If

            ' The tmps collection is indexed from 1 to Count.
            For i = 1 To tmps.Count

                Dim tmp As ESTmp = tmps.item(i)

                tmpRow = tmpDt.NewRow()

                ' Column 0 takes RtId and column 1 takes RtName, matching the column order created
                ' above.
                tmpRow(0) = tmp.RtId
                tmpRow(1) = tmp.RtName

                tmpDt.Rows.Add(tmpRow)

                '释放对象
                tmp = Nothing
            Next

            Dim tmpDv As New Data.DataView(tmpDt)

            With grd
                ' Styles are applied before DataBind so that the bound items pick them up.
                DataStyleSet(grd)
                .CellPadding = 0
                .CellSpacing = 0
                .Width = Unit.Parse("98%")
                .DataSource = tmpDv

                ' The handler is attached on each call because every request builds a new page
                ' instance; showGrid runs at most once per request on the shown paths.
                AddHandler .ItemDataBound, AddressOf grid_itemDataBound
                .DataBind()
            End With
            ' Every row gets the same full list of targets. For example, names "A,B" with ids
            ' "7,9" add A (value 7) and B (value 9) to each row's drop-down. strId must have at
            ' least as many entries as strName, otherwise the index throws and the Catch reports
            ' it.
            If txtToName.Text <> "" Then
                Dim strName() As String
                Dim strId() As String

                strName = Split(txtToName.Text, ",")
                strId = Split(hidUserIds.Value, ",")

                For i = 0 To grd.Items.Count - 1
                    For iNo As Integer = 0 To UBound(strName)
                        Dim liTemp As New System.Web.UI.WebControls.ListItem
                        liTemp.Text = strName(iNo)
                        liTemp.Value = strId(iNo)
                        ' The drop-down is taken as the second control of the third cell, an index
                        ' layout that btnOk_Click depends on as well.
                        CType(grd.Items(i).Cells(2).Controls(1), DropDownList).Items.Add(liTemp)

                    Next
                Next
            End If
            ' Once targets are chosen, the second tab is shown and the tab label colours swap to
            ' mark it as active.
            If txtToName.Text <> "" Then
                tab1.Style.Add("display", "none")
                tab2.Style.Add("display", "")
                lblTab1.Style.Add("background-color", "#f0f8ff")
                lblTab2.Style.Add("background-color", "#3399cc")
            End If
            ' With no items there is nothing to hand over, so the first tab, the department button
            ' and OK are all disabled.
            If grd.Items.Count = 0 Then
                tab1.Disabled = True
                btnSelDept.Disabled = True
                btnOk.Enabled = False
            End If

            '==========斑马线
            If thisstyle.turnflag = "1" Then
                Dim k As Integer
                Dim iRowCount As Integer = grd.Items.Count
                ' Even-indexed rows get turnColor1 and odd-indexed rows get turnColor2, so rows 0
                ' and 2 share one colour and row 1 gets the other.
                For k = 0 To iRowCount - 1
                    If k Mod 2 = 0 Then
                        grd.Items(k).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor1)
                    Else
                        grd.Items(k).BackColor = System.Drawing.Color.FromName(thisstyle.turnColor2)
                    End If
                Next
            End If

        Catch eSysErr As Exception
            ' Any exception, including the index and cast failures above, is reported with code
            ' -3001.
            errWindow.errDebug(Me, -3001, eSysErr.Message, True)
            Exit Sub
        Finally
            '释放对象
            tmps = Nothing
            home = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every grid item, including the header and footer rows.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        Dim i As Integer
        ' The first cell is hidden but stays in the control tree, so its Label still supplies the
        ' item id to btnOk_Click.
        e.Item.Cells(0).Visible = False
        '修改颜色显示
        Dim iCellCount As Integer = e.Item.Cells.Count
        For i = 0 To iCellCount - 1
            Dim tCell As System.Web.UI.WebControls.TableCell = e.Item.Cells(i)
            '字体大小，颜色
            tCell.Style.Add("font-size", thisstyle.HbgFontSize.ToString())
            tCell.Style.Add("color", thisstyle.HbgFontColor)

            If tCell.Controls.Count > 0 Then
                ' Type names are compared ignoring case; "datagridlinkbutton" covers the buttons
                ' the grid generates itself.
                If String.Compare(tCell.Controls(0).GetType().Name, "linkbutton", True) = 0 Or String.Compare(tCell.Controls(0).GetType().Name, "datagridlinkbutton", True) = 0 Then
                    CType(tCell.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                    CType(tCell.Controls(0), System.Web.UI.WebControls.LinkButton).Style.Add("color", thisstyle.HbgFontColor)
                ElseIf String.Compare(tCell.Controls(0).GetType().Name, "HyperLink", True) = 0 Then
                    CType(tCell.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("font-size", thisstyle.HbgFontSize.ToString())
                    CType(tCell.Controls(0), System.Web.UI.WebControls.HyperLink).Style.Add("color", thisstyle.HbgFontColor)
                End If
            End If
            tCell = Nothing
        Next

        '==========鼠标经过背景
        If thisstyle.turnflag = "1" Then
            '不经过鼠标处理

        Else
            ' Hover scripts are added only to data rows, and only when striping is off.
            If (e.Item.ItemType = ListItemType.Item) Or (e.Item.ItemType = ListItemType.AlternatingItem) Or (e.Item.ItemType = ListItemType.SelectedItem) Then
                ' When the selected colour differs from the hover colour, the scripts leave alone
                ' any row whose current background equals the lower-cased selected colour.
                If thisstyle.thselBgColor.Trim().ToLower() <> thisstyle.thoverColor.Trim().ToLower() Then
                    e.Item.Attributes.Add("onmouseover", "if('" + thisstyle.thselBgColor.Trim().ToLower() + "'!=this.style.backgroundColor){this.style.backgroundColor='" & thisstyle.thoverColor & "'}")
                    e.Item.Attributes.Add("onmouseout", "if('" + thisstyle.thselBgColor.Trim().ToLower() + "'!=this.style.backgroundColor){this.style.backgroundColor='" & thisstyle.thoutColor & "'}")
                Else
                    e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & thisstyle.thoverColor & "'")
                    'grd.SelectedItemIndex赋值问题
                    i = grd.SelectedIndex
                    If (i < 0) Then
                        i = 0
                    End If
                    If (i <> e.Item.ItemIndex) Then
                        e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & thisstyle.HbgColor & "'")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands over each row's item from the source user to the target chosen in that row. It then
    ''' tells the parent window to refresh, but only if every call succeeds.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim i As Integer
        Dim m_class As New ESM

        Try
            Dim ddlObj As New DropDownList

            ' The ESM connection is opened once before the loop, and every HandoverJob call uses
            ' it.
            m_class.connect(thisConn.m_state)

            For i = 0 To grd.Items.Count - 1
                ddlObj = CType(grd.Items(i).Cells(2).Controls(1), DropDownList)
                ' A DropDownList with items always reports a selected item (the first one by
                ' default), so every row whose list has entries is handed over. Rows with empty
                ' lists are skipped. This relies on the items added in showGrid surviving the
                ' postback.
                If Not ddlObj.SelectedItem Is Nothing Then
                    ' The item id comes from the Label in the hidden first cell. The selected
                    ' value must convert to Integer; otherwise CType throws and the Catch reports
                    ' it.
                    m_class.HandoverJob(CType(grd.Items(i).Cells(0).Controls(1), Label).Text, ViewState("userId"), CType(ddlObj.SelectedItem.Value, Integer), Nothing)
                End If
            Next
            Response.Write("<script>window.parent.AfterDeptAdmin();</script>")
        Catch eSysErr As Exception
            errWindow.errDebug(Me, -3001, eSysErr.Message, True)
            Exit Sub
        Finally
            m_class = Nothing
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes the flow through the parent window's callback without making any changes.
        Response.Write("<script>window.parent.AfterDeptAdmin();</script>")
    End Sub

    '********************************************************************************
    '格式设置
    '参数说明
    '   g:DataGrid名
    '********************************************************************************
    Public Overloads Sub DataStyleSet(ByVal g As WebControls.DataGrid)
        ' Only a flag value of 1 turns a font option on; any other value turns it off.
        With g
            '选择某个Item后，设置其色彩
            .SelectedItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thselBgColor)
            '设置头文部背景颜色
            .HeaderStyle.BackColor = System.Drawing.Color.FromName(thisstyle.thBgColor)
            '设置头文部文字
            .HeaderStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.thbgFontColor)
            .HeaderStyle.Font.Name = thisstyle.thbgFontName
            If thisstyle.setBold = 1 Then
                .HeaderStyle.Font.Bold = True
            Else
                .HeaderStyle.Font.Bold = False
            End If
            If thisstyle.setItalic = 1 Then
                .HeaderStyle.Font.Italic = True
            Else
                .HeaderStyle.Font.Italic = False
            End If
            If thisstyle.setOverline = 1 Then
                .HeaderStyle.Font.Overline = True
            Else
                .HeaderStyle.Font.Overline = False
            End If
            If thisstyle.setUnderline = 1 Then
                .HeaderStyle.Font.Underline = True
            Else
                .HeaderStyle.Font.Underline = False
            End If
            If thisstyle.setStrikeout = 1 Then
                .HeaderStyle.Font.Strikeout = True
            Else
                .HeaderStyle.Font.Strikeout = False
            End If
            ' The height is parsed from its string form, so 25 becomes "25", which Unit.Parse
            ' reads as 25 pixels. A value that cannot be parsed throws, and within showGrid that
            ' is caught.
            .HeaderStyle.Height = Unit.Parse(CStr(thisstyle.theight))
            If thisstyle.setClrj = 1 Then
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            End If

            '设置列表文字
            .ItemStyle.BackColor = System.Drawing.Color.FromName(thisstyle.HbgColor)
            ' Colour names are resolved by Color.FromName.
            .ItemStyle.ForeColor = System.Drawing.Color.FromName(thisstyle.HbgFontColor)
            .ItemStyle.Font.Name = thisstyle.HbgFontName
            If thisstyle.setHBold = 1 Then
                .ItemStyle.Font.Bold = True
            Else
                .ItemStyle.Font.Bold = False
            End If
            If thisstyle.setHItalic = 1 Then
                .ItemStyle.Font.Italic = True
            Else
                .ItemStyle.Font.Italic = False
            End If
            If thisstyle.setHOverline = 1 Then
                .ItemStyle.Font.Overline = True
            Else
                .ItemStyle.Font.Overline = False
            End If
            If thisstyle.setHUnderline = 1 Then
                .ItemStyle.Font.Underline = True
            Else
                .ItemStyle.Font.Underline = False
            End If
            If thisstyle.setHStrikeout = 1 Then
                .ItemStyle.Font.Strikeout = True
            Else
                .ItemStyle.Font.Strikeout = False
            End If
            If thisstyle.setHClrj = 1 Then
                .ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .ItemStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            .ItemStyle.Height = Unit.Parse(CStr(thisstyle.Htheight))
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the grid on postback using the hidUserIds and hidUserNames values posted by the
    ''' browser; userId still comes from ViewState because InitData does not run on postbacks.
    ''' </summary>
    Private Sub refreshSelf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refreshSelf.Click

        showGrid()

    End Sub
End Class
