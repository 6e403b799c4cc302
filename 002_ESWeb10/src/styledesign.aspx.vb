' Lets a user design the look of a data grid (header and body fonts, colours, heights, alignment,
' hover and selection colours or alternating row colours, page size and width), preview it on
' sample rows, and save it or call ToResume through ESWCom10.DataGridStyleClass. Page_Load reads
' the stored style from Session("GridStyleStructure") into thisstyle on every request. On the
' first request Data_itemload copies that style into the form controls. Every postback re-applies
' the tab kept in Session("tab") and rebuilds the preview with grid_itemData. grid_itemData binds
' CreateDataSource's rows, and during that bind grid_itemDataBound fills varrayList with the
' per-row byte counts used to size the grid.
Imports ESBase10
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class styledesign
    Inherits ESBasePage
    Implements System.Web.SessionState.IRequiresSessionState

    Dim mbLocal As Boolean = True
    Private styleset As inc.styleInfo
    ''' <summary>
    ''' Holds one entry per item bound into dbgrid1 during the current request, as a string: the
    ''' byte count of that item's cell text. grid_itemData reads the largest entry to compute a
    ''' fixed grid width.
    ''' </summary>
    Private varrayList As New ArrayList
    Private v As Integer
    ''' <summary>
    ''' Read again from session at the start of every request; Data_itemload reads its members only
    ''' on the first request, when it seeds the form controls.
    ''' </summary>
    Private thisstyle As inc.styleInfo

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session style is read before anything else because Data_itemload dereferences it on
        ' the first request.
        thisstyle = CType(Session("GridStyleStructure"), inc.styleInfo)
        If Not IsPostBack Then
            ' Page-level data binding runs only when mRm is set. The connection check below then
            ' uses mRm for its error text.
            If Not mRm Is Nothing Then
                Page.DataBind()
            End If

            ' Without a session connection, the error is reported through errWindow and loading
            ' stops before any control is filled or the grid is built.
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
                Exit Sub
            End If
            DBTitle()
            ' The preview panel starts hidden and its controls are cleared; only btn_ll makes it
            ' visible.
            panelMain.Visible = False
            If panelMain.Controls.Count > 0 Then
                panelMain.Controls.Clear()
            End If
            Me.Data_itemload()
        Else
            If Session("conn") Is Nothing Then
                errWindow.errDebug(Me, "3859", mRm.GetString("S00272"), True)
                Exit Sub
            End If
            ' Re-applies the tab chosen on an earlier request, which DBTitle, DBClumn or DBYuanshi
            ' recorded in Session("tab"). If the key holds none of the three values, no tab method
            ' runs.
            If Session("tab") = "tabs0" Then
                DBTitle()
            ElseIf Session("tab") = "tabs1" Then
                DBClumn()
            ElseIf Session("tab") = "tabs2" Then
                DBYuanshi()
            End If
            ' The preview is rebuilt on every postback, so the grid reflects whatever values are
            ' currently in the form.
            grid_itemData()
        End If


    End Sub


    ''' <summary>
    ''' Builds the sample preview data: eight columns whose headers come from resources (the third
    ''' is typed Date), filled with identical rows. The loop bound 0 To 10 is inclusive, so the view
    ''' holds 11 rows. Returned as a DataView for dbgrid1.DataSource.
    ''' </summary>
    Public Overloads Function CreateDataSource() As System.Collections.ICollection

        Dim dt As DataTable = New DataTable
        dt.Columns.Add(New DataColumn(mRm.GetString("S00543"), GetType(String)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00544"), GetType(String)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00545"), GetType(Date)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00546"), GetType(String)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00547"), GetType(String)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00548"), GetType(String)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00549"), GetType(String)))
        dt.Columns.Add(New DataColumn(mRm.GetString("S00550"), GetType(String)))

        Dim dr As DataRow
        Dim i As Integer = 0
        For i = 0 To 10
            dr = dt.NewRow()
            dr(0) = mRm.GetString("S00553")
            dr(1) = "080409001"
            dr(2) = "2008-4-9"
            dr(3) = "Admin"
            dr(4) = mRm.GetString("S00551")
            dr(5) = "KH001"
            dr(6) = mRm.GetString("S00552")
            dr(7) = "-"
            dt.Rows.Add(dr)
        Next
        Dim dataView As DataView = New DataView(dt)
        CreateDataSource = dataView

    End Function

    ''' <summary>
    ''' Called for every item dbgrid1 binds, including header and footer items. It adds hover
    ''' scripts to data rows and records each item's text size for the width calculation in
    ''' grid_itemData.
    ''' </summary>
    Private Sub grid_itemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        ' In alternating-colour mode (rdo_yes), no hover script is attached. Rows only receive the
        ' fixed colours grid_itemData sets after binding.
        If rdo_yes.Checked = True Then
        Else
            If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
                ' When the selection colour differs from the hover colour,
                ' publicCls.rowHoverScript builds both handlers from the escaped selection colour
                ' plus either the hover colour or the normal background. When the two are equal,
                ' plain inline scripts set the background directly.
                If txt_sel1.Text.ToString.Trim.ToLower <> txt_sel2.Text.ToString.Trim.ToLower Then
                    e.Item.Attributes.Add("onmouseover", publicCls.rowHoverScript(JsText(txt_sel1.Text.ToString.Trim.ToLower), JsText(txt_sel2.Text.ToString.Trim())))
                    e.Item.Attributes.Add("onmouseout", publicCls.rowHoverScript(JsText(txt_sel1.Text.ToString.Trim.ToLower), JsText(txt_colbgcolor.Text.ToString.Trim())))
                Else
                    e.Item.Attributes.Add("onmouseover", "this.style.backgroundColor='" & JsText(txt_sel2.Text.ToString.Trim()) & "'")
                    ' The row at SelectedIndex gets no onmouseout handler, so after hovering it
                    ' keeps the hover colour, which in this branch equals the selection colour.
                    If dbgrid1.SelectedIndex = e.Item.ItemIndex Then
                    Else
                        e.Item.Attributes.Add("onmouseout", "this.style.backgroundColor='" & JsText(txt_colbgcolor.Text.ToString.Trim()) & "'")
                    End If
                End If

            End If
        End If

        ' Sums the Encoding.Default byte count of every cell's text. This runs outside the
        ' item-type check, so header and footer items add entries to varrayList too. For example,
        ' cells "KH001" and "Admin" add 5 + 5 = 10 to the total.
        Dim countz As Integer = 0
        Dim countdj As Integer = e.Item.Cells.Count
        Dim i As Integer
        Dim enc As Encoding
        For i = 0 To countdj - 1
            enc = Encoding.Default
            countz = countz + enc.GetByteCount(e.Item.Cells.Item(i).Text)

        Next
        varrayList.Add(countz.ToString)

    End Sub

    Private Shared Function JsText(ByVal s As String) As String
        Dim sb As New StringBuilder
        For Each c As Char In s
            If AscW(c) < 32 OrElse c = "\"c OrElse c = "'"c OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "&"c Then
                sb.Append("\u").Append(AscW(c).ToString("x4"))
            Else
                sb.Append(c)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Page_Load has already rebuilt the grid on this postback; this handler makes the panel
    ''' visible and binds the grid once more.
    ''' </summary>
    Private Sub btn_ll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ll.Click
        panelMain.Visible = True
        grid_itemData()
    End Sub

    ''' <summary>
    ''' Opens the component on the current connection state and calls ToResume. A False result shows
    ''' S00557 followed by the component's errDesc; success shows S00556. Clearing the display style
    ''' makes the message visible either way.
    ''' </summary>
    Private Sub btn_huifu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_huifu.Click
        Dim ESWComObj As New ESWCom10.DataGridStyleClass
        With ESWComObj
            .conn(thisConn.m_state)
            If Not .ToResume Then
                message.InnerHtml = mRm.GetString("S00557") & "," & .errDesc
                message.Style("display") = ""
                Exit Sub
            End If
            message.InnerHtml = mRm.GetString("S00556")
            message.Style("display") = ""
        End With
        ESWComObj = Nothing
    End Sub
    ''' <summary>
    ''' Applies every form setting to dbgrid1's header and item styles, binds the sample data, then
    ''' sets the width, alternating colours and selected row. A blank colour box falls back to the
    ''' same defaults Data_itemload uses. A non-blank value is trimmed and handed to Color.FromName
    ''' unchanged.
    ''' </summary>
    Private Sub grid_itemData()
        With dbgrid1
            .DataSource = CreateDataSource()
            .CellPadding = 3
            .CellSpacing = 0

            If txt_titbgcolor.Text = "" Then
                .HeaderStyle.BackColor = System.Drawing.Color.FromName("#c9d7e4")
            Else
                .HeaderStyle.BackColor = System.Drawing.Color.FromName(txt_titbgcolor.Text.ToString.Trim)
            End If
            If txt_titfontcolor.Text = "" Then
                .HeaderStyle.ForeColor = System.Drawing.Color.FromName("#000000")
            Else
                .HeaderStyle.ForeColor = System.Drawing.Color.FromName(txt_titfontcolor.Text.ToString.Trim)
            End If
            .HeaderStyle.Font.Name = cbo_fontname.SelectedValue.ToString.Trim
            ' The combo value is a bare number, and "px" is appended before parsing. For example,
            ' "12" becomes a 12px header font.
            .HeaderStyle.Font.Size = FontUnit.Parse(cbo_fontsize.SelectedValue.ToString.Trim & "px")

            ' An empty height box gives 24; otherwise the trimmed text goes to Unit.Parse, so a
            ' value without a unit is read as pixels.
            If txt_height.Text = "" Then
                .HeaderStyle.Height = Unit.Parse("24")
            Else
                .HeaderStyle.Height = Unit.Parse(txt_height.Text.ToString.Trim)
            End If
            If (rdo_boldYes.Checked = True) Then
                .HeaderStyle.Font.Bold = True
            Else
                .HeaderStyle.Font.Bold = False
            End If
            If (rdo_ItalicYes.Checked = True) Then
                .HeaderStyle.Font.Italic = True
            Else
                .HeaderStyle.Font.Italic = False
            End If
            If (rdo_OverlineYes.Checked = True) Then
                .HeaderStyle.Font.Overline = True
            Else
                .HeaderStyle.Font.Overline = False
            End If
            If (rdo_UnderlineYes.Checked = True) Then
                .HeaderStyle.Font.Underline = True
            Else
                .HeaderStyle.Font.Underline = False
            End If
            If (rdo_StrikeoutYes.Checked = True) Then
                .HeaderStyle.Font.Strikeout = True
            Else
                .HeaderStyle.Font.Strikeout = False
            End If
            If rdo_Center.Checked = True Then
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            End If

            If txt_colbgcolor.Text = "" Then
                .ItemStyle.BackColor = System.Drawing.Color.FromName("#ffffff")
            Else
                .ItemStyle.BackColor = System.Drawing.Color.FromName(txt_colbgcolor.Text.ToString.Trim)
            End If
            If txt_colfontcolor.Text = "" Then
                .ItemStyle.ForeColor = System.Drawing.Color.FromName("#000000")
            Else
                .ItemStyle.ForeColor = System.Drawing.Color.FromName(txt_colfontcolor.Text.ToString.Trim)
            End If
            .ItemStyle.Font.Size = FontUnit.Parse(cbo_hfontsize.SelectedValue.ToString.Trim & "px")
            .ItemStyle.Font.Name = cbo_hfontname.SelectedValue.ToString.Trim
            If txt_Hheight.Text = "" Then
                .ItemStyle.Height = Unit.Parse("24")
            Else
                .ItemStyle.Height = Unit.Parse(txt_Hheight.Text.ToString.Trim)
            End If
            If (rdo_HBoldYes.Checked = True) Then
                .ItemStyle.Font.Bold = True
            Else
                .ItemStyle.Font.Bold = False
            End If
            If (rdo_HItalicYes.Checked = True) Then
                .ItemStyle.Font.Italic = True
            Else
                .ItemStyle.Font.Italic = False
            End If
            If (rdo_HOverlineYes.Checked = True) Then
                .ItemStyle.Font.Overline = True
            Else
                .ItemStyle.Font.Overline = False
            End If
            If (rdo_HUnderlineYes.Checked = True) Then
                .ItemStyle.Font.Underline = True
            Else
                .ItemStyle.Font.Underline = False
            End If
            If (rdo_HStrikeoutYes.Checked = True) Then
                .ItemStyle.Font.Strikeout = True
            Else
                .ItemStyle.Font.Strikeout = False
            End If
            If rdo_HCenter.Checked = True Then
                .ItemStyle.HorizontalAlign = HorizontalAlign.Center
            Else
                .ItemStyle.HorizontalAlign = HorizontalAlign.Left
            End If
            ' In hover/selection mode, the selection panels are shown and the alternating-colour
            ' panels are hidden. The selected-row back colour comes from the lower-cased txt_sel1
            ' value.
            If rdo_no.Checked = True Then
                rdo_yes.Checked = False
                pnl_sel.Style("display") = ""
                pnl_sel2.Style("display") = ""
                pnl_sel3.Style("display") = ""
                pnl_sel4.Style("display") = ""
                pnl_turn.Style("display") = "none"
                pnl_turn2.Style("display") = "none"
                pnl_turn3.Style("display") = "none"
                pnl_turn4.Style("display") = "none"
                .SelectedItemStyle.BackColor = System.Drawing.Color.FromName(txt_sel1.Text.ToString.Trim.ToLower)

            End If
            ' Val reads only the leading number in the text. For example, "15" gives 15 and "abc"
            ' gives 0.
            If txt_rowmax.Text = "" Then
                .PageSize = 10
            Else
                .PageSize = CInt(Val(txt_rowmax.Text.ToString.Trim))
            End If

            ' The handler must be attached before DataBind, because DataBind is what fills
            ' varrayList, and the width calculation just below reads it.
            AddHandler .ItemDataBound, AddressOf grid_itemDataBound
            .DataBind()
            ' rdo_tbzh means full width (100%). Otherwise the width is the largest recorded byte
            ' count times (font size − 1), computed for both header and body; the larger value
            ' wins. Example: a largest count of 60 with header size 12 and body size 14 gives 660
            ' and 780, so the width is 780.
            If rdo_tbzh.Checked = True Then
                .Width = Unit.Parse("100%")
            Else
                Dim maxz As Integer = 0
                Dim v As Integer
                For v = 0 To varrayList.Count - 1
                    If Val(varrayList(v)) > maxz Then
                        maxz = CInt(Val(varrayList(v)))
                    End If
                Next
                Dim titkd As Integer = CInt(maxz * (Val(cbo_fontsize.SelectedValue) - 1))
                Dim cellkd As Integer = CInt(maxz * (Val(cbo_hfontsize.SelectedValue) - 1))
                If titkd > cellkd Then
                    .Width = Unit.Parse(titkd.ToString)
                Else
                    .Width = Unit.Parse(cellkd.ToString)
                End If
            End If

        End With
        ' Alternating-colour mode swaps the visible panels and colours items after binding, since
        ' dbgrid1.Items exist only once DataBind has run. Even indexes (0, 2, …) take txt_jx1 and
        ' odd indexes take txt_jx2.
        If rdo_yes.Checked = True Then
            rdo_no.Checked = False
            pnl_sel.Style("display") = "none"
            pnl_sel2.Style("display") = "none"
            pnl_sel3.Style("display") = "none"
            pnl_sel4.Style("display") = "none"
            pnl_turn.Style("display") = ""
            pnl_turn2.Style("display") = ""
            pnl_turn3.Style("display") = ""
            pnl_turn4.Style("display") = ""
            Dim theallcol As Integer = dbgrid1.Items.Count
            Dim i As Integer
            For i = 0 To theallcol - 1
                If i Mod 2 = 0 Then
                    dbgrid1.Items(i).BackColor = System.Drawing.Color.FromName(txt_jx1.Text.ToString.Trim)
                Else
                    dbgrid1.Items(i).BackColor = System.Drawing.Color.FromName(txt_jx2.Text.ToString.Trim)
                End If
            Next
        End If


        ' Selects the first row when nothing is selected and rows exist. The next check resets a
        ' selection that points past the last item back to 0.
        If (dbgrid1.SelectedIndex = -1 And dbgrid1.Items.Count > 0) Then
            dbgrid1.SelectedIndex = 0
        End If

        If dbgrid1.SelectedIndex > dbgrid1.Items.Count - 1 Then
            dbgrid1.SelectedIndex = 0
        End If
    End Sub


    ''' <summary>
    ''' Runs only on the first request. It fills both font combos with the same font names (each
    ''' resource string from S00560 to S00575 that is not empty), then copies each member of
    ''' thisstyle into its control. An empty string or a zero value takes a fixed default. Each flag
    ''' is compared with 1, so any other value selects the No, Left or fixed-width option.
    ''' </summary>
    Public Function Data_itemload()
        If mRm.GetString("S00560") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00560"))
            cbo_hfontname.Items.Add(mRm.GetString("S00560"))

        End If
        If mRm.GetString("S00561") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00561"))
            cbo_hfontname.Items.Add(mRm.GetString("S00561"))
        End If
        If mRm.GetString("S00562") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00562"))
            cbo_hfontname.Items.Add(mRm.GetString("S00562"))
        End If
        If mRm.GetString("S00563") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00563"))
            cbo_hfontname.Items.Add(mRm.GetString("S00563"))
        End If
        If mRm.GetString("S00564") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00564"))
            cbo_hfontname.Items.Add(mRm.GetString("S00564"))
        End If
        If mRm.GetString("S00565") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00565"))
            cbo_hfontname.Items.Add(mRm.GetString("S00565"))
        End If
        If mRm.GetString("S00566") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00566"))
            cbo_hfontname.Items.Add(mRm.GetString("S00566"))
        End If
        If mRm.GetString("S00567") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00567"))
            cbo_hfontname.Items.Add(mRm.GetString("S00567"))
        End If
        If mRm.GetString("S00568") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00568"))
            cbo_hfontname.Items.Add(mRm.GetString("S00568"))
        End If
        If mRm.GetString("S00569") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00569"))
            cbo_hfontname.Items.Add(mRm.GetString("S00569"))
        End If
        If mRm.GetString("S00570") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00570"))
            cbo_hfontname.Items.Add(mRm.GetString("S00570"))
        End If
        If mRm.GetString("S00571") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00571"))
            cbo_hfontname.Items.Add(mRm.GetString("S00571"))
        End If
        If mRm.GetString("S00572") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00572"))
            cbo_hfontname.Items.Add(mRm.GetString("S00572"))
        End If
        If mRm.GetString("S00573") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00573"))
            cbo_hfontname.Items.Add(mRm.GetString("S00573"))
        End If
        If mRm.GetString("S00574") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00574"))
            cbo_hfontname.Items.Add(mRm.GetString("S00574"))
        End If
        If mRm.GetString("S00575") <> "" Then
            cbo_fontname.Items.Add(mRm.GetString("S00575"))
            cbo_hfontname.Items.Add(mRm.GetString("S00575"))
        End If
        If thisstyle.thBgColor = "" Then
            txt_titbgcolor.Text = "#c9d7e4"
        Else
            txt_titbgcolor.Text = thisstyle.thBgColor
        End If
        If thisstyle.thbgFontColor = "" Then
            txt_titfontcolor.Text = "#000000"
        Else
            txt_titfontcolor.Text = thisstyle.thbgFontColor
        End If
        If thisstyle.thbgFontName.Trim = "" Then
            ' "Arial" is used as the default selection, so it has to match one of the items added
            ' to the list above.
            cbo_fontname.SelectedValue = "Arial"
        Else
            cbo_fontname.SelectedValue = thisstyle.thbgFontName
        End If

        If thisstyle.thbgFontSize.ToString = "" Then
            cbo_fontsize.SelectedValue = 12
        Else
            cbo_fontsize.SelectedValue = thisstyle.thbgFontSize
        End If

        ' Both buttons of each Yes/No pair are set explicitly, so exactly one of them is checked
        ' whatever the stored value.
        If thisstyle.setBold = 1 Then
            rdo_boldYes.Checked = True
            rdo_boldNo.Checked = False
        Else
            rdo_boldNo.Checked = True
            rdo_boldYes.Checked = False
        End If
        If thisstyle.setItalic = 1 Then
            rdo_ItalicYes.Checked = True
            rdo_ItalicNo.Checked = False
        Else
            rdo_ItalicNo.Checked = True
            rdo_ItalicYes.Checked = False
        End If
        If thisstyle.setOverline = 1 Then
            rdo_OverlineYes.Checked = True
            rdo_OverlineNo.Checked = False
        Else
            rdo_OverlineNo.Checked = True
            rdo_OverlineYes.Checked = False
        End If
        If thisstyle.setUnderline = 1 Then
            rdo_UnderlineYes.Checked = True
            rdo_UnderlineNo.Checked = False
        Else
            rdo_UnderlineNo.Checked = True
            rdo_UnderlineYes.Checked = False
        End If
        If thisstyle.setStrikeout = 1 Then
            rdo_StrikeoutYes.Checked = True
            rdo_StrikeoutNo.Checked = False
        Else
            rdo_StrikeoutNo.Checked = True
            rdo_StrikeoutYes.Checked = False
        End If
        If thisstyle.theight = 0 Then
            txt_height.Text = 24
        Else
            txt_height.Text = thisstyle.theight
        End If
        If thisstyle.setClrj = 1 Then
            rdo_Center.Checked = True
            rdo_Left.Checked = False
        Else
            rdo_Left.Checked = True
            rdo_Center.Checked = False
        End If

        If thisstyle.HbgColor = "" Then
            txt_colbgcolor.Text = "#ffffff"
        Else
            txt_colbgcolor.Text = thisstyle.HbgColor
        End If
        If thisstyle.HbgFontColor = "" Then
            txt_colfontcolor.Text = "#000000"
        Else
            txt_colfontcolor.Text = thisstyle.HbgFontColor
        End If
        If thisstyle.HbgFontName = "" Then
            cbo_hfontname.SelectedValue = "Arial"
        Else
            cbo_hfontname.SelectedValue = thisstyle.HbgFontName
        End If
        If thisstyle.HbgFontSize = 0 Then
            cbo_hfontsize.SelectedValue = 12
        Else
            cbo_hfontsize.SelectedValue = thisstyle.HbgFontSize
        End If
        If thisstyle.setHBold = 1 Then
            rdo_HBoldYes.Checked = True
            rdo_HBoldNo.Checked = False
        Else
            rdo_HBoldNo.Checked = True
            rdo_HBoldYes.Checked = False
        End If
        If thisstyle.setHItalic = 1 Then
            rdo_HItalicYes.Checked = True
            rdo_HItalicNo.Checked = False
        Else
            rdo_HItalicNo.Checked = True
            rdo_HItalicYes.Checked = False
        End If
        If thisstyle.setHOverline = 1 Then
            rdo_HOverlineYes.Checked = True
            rdo_HOverlineNo.Checked = False
        Else
            rdo_HOverlineNo.Checked = True
            rdo_HOverlineYes.Checked = False
        End If
        If thisstyle.setHUnderline = 1 Then
            rdo_HUnderlineYes.Checked = True
            rdo_HUnderlineNo.Checked = False
        Else
            rdo_HUnderlineNo.Checked = True
            rdo_HUnderlineYes.Checked = False
        End If
        If thisstyle.setHStrikeout = 1 Then
            rdo_HStrikeoutYes.Checked = True
            rdo_HStrikeoutNo.Checked = False
        Else
            rdo_HStrikeoutNo.Checked = True
            rdo_HStrikeoutYes.Checked = False
        End If
        If thisstyle.setHClrj = 1 Then
            rdo_HCenter.Checked = True
            rdo_HLeft.Checked = False
        Else
            rdo_HLeft.Checked = True
            rdo_HCenter.Checked = False
        End If
        ' setHWeight = 1 selects full width (rdo_tbzh); any other value selects the computed width
        ' (rdo_tbgd) that grid_itemData derives from varrayList.
        If thisstyle.setHWeight = 1 Then
            rdo_tbzh.Checked = True
            rdo_tbgd.Checked = False
        Else
            rdo_tbgd.Checked = True
            rdo_tbzh.Checked = False
        End If
        ' turnflag = 1 selects alternating-colour mode and shows only its panels. Otherwise
        ' hover/selection mode is selected with its panels. grid_itemData repeats this panel
        ' switching on every build.
        If thisstyle.turnflag = 1 Then
            rdo_yes.Checked = True
            rdo_no.Checked = False
            pnl_sel.Style("display") = "none"
            pnl_sel2.Style("display") = "none"
            pnl_sel3.Style("display") = "none"
            pnl_sel4.Style("display") = "none"
            pnl_turn.Style("display") = ""
            pnl_turn2.Style("display") = ""
            pnl_turn3.Style("display") = ""
            pnl_turn4.Style("display") = ""
        Else
            rdo_no.Checked = True
            rdo_yes.Checked = False
            pnl_sel.Style("display") = ""
            pnl_sel2.Style("display") = ""
            pnl_sel3.Style("display") = ""
            pnl_sel4.Style("display") = ""
            pnl_turn.Style("display") = "none"
            pnl_turn2.Style("display") = "none"
            pnl_turn3.Style("display") = "none"
            pnl_turn4.Style("display") = "none"
        End If

        ' The defaults for the alternating, selection and hover colours, and for body height and
        ' page size, apply only when the stored value is empty or zero.
        If thisstyle.turnColor1 = "" Then
            txt_jx1.Text = "white"
        Else
            txt_jx1.Text = thisstyle.turnColor1
        End If
        If thisstyle.turnColor2 = "" Then
            txt_jx2.Text = "#E1E8EF"
        Else
            txt_jx2.Text = thisstyle.turnColor2
        End If
        If thisstyle.thselBgColor = "" Then
            txt_sel1.Text = "#fff5d7"
        Else
            txt_sel1.Text = thisstyle.thselBgColor
        End If

        If thisstyle.thoverColor = "" Then
            txt_sel2.Text = "#E1E8EF"
        Else
            txt_sel2.Text = thisstyle.thoverColor
        End If
        If thisstyle.Htheight = 0 Then
            txt_Hheight.Text = 24
        Else
            txt_Hheight.Text = thisstyle.Htheight
        End If
        If thisstyle.pageSize = 0 Then
            txt_rowmax.Text = 15
        Else
            txt_rowmax.Text = thisstyle.pageSize
        End If
    End Function

    Private Sub btn_title_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_title.Click
        Call DBTitle()
    End Sub

    Private Sub tbn_clumn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbn_clumn.Click
        Call DBClumn()
    End Sub

    Private Sub btn_yuanshi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_yuanshi.Click
        Call DBYuanshi()
    End Sub
    ''' <summary>
    ''' Shows the header-style tab and marks its button and header cell as active. Storing "tabs0"
    ''' in Session lets Page_Load restore this tab on later postbacks. The save and preview cells
    ''' stay visible and the restore cell stays hidden.
    ''' </summary>
    Private Sub DBTitle()
        message.InnerHtml = ""
        Session("tab") = "tabs0"
        Tabs0.Style("display") = ""
        Tabs1.Style("display") = "none"
        Tabs2.Style("display") = "none"
        td_save.Style("display") = ""
        td_ll.Style("display") = ""
        message.Style("display") = ""
        td_huifu.Style("display") = "none"
        btn_title.CssClass = "titlemouseover"
        tbn_clumn.CssClass = "tabtitle"
        btn_yuanshi.CssClass = "tabtitle"


        TabTitle0.Attributes("class") = "titlemouseover"
        TabTitle1.Attributes("class") = "tabtitle"
        TabTitle2.Attributes("class") = "tabtitle"
    End Sub
    ''' <summary>
    ''' Same as DBTitle, but for the body-style tab, which is recorded as "tabs1".
    ''' </summary>
    Private Sub DBClumn()
        message.InnerHtml = ""
        Session("tab") = "tabs1"
        Tabs0.Style("display") = "none"
        Tabs1.Style("display") = ""
        Tabs2.Style("display") = "none"
        td_save.Style("display") = ""
        td_ll.Style("display") = ""
        message.Style("display") = ""
        td_huifu.Style("display") = "none"
        btn_title.CssClass = "tabtitle"
        tbn_clumn.CssClass = "titlemouseover"
        btn_yuanshi.CssClass = "tabtitle"

        TabTitle0.Attributes("class") = "tabtitle"
        TabTitle1.Attributes("class") = "titlemouseover"
        TabTitle2.Attributes("class") = "tabtitle"
    End Sub
    ''' <summary>
    ''' Shows the third tab and records "tabs2". Unlike the other two tabs, it hides the save cell,
    ''' preview cell and message, and shows only the restore cell used by btn_huifu.
    ''' </summary>
    Private Sub DBYuanshi()
        message.InnerHtml = ""
        Session("tab") = "tabs2"
        Tabs0.Style("display") = "none"
        Tabs1.Style("display") = "none"
        Tabs2.Style("display") = ""
        td_save.Style("display") = "none"
        td_ll.Style("display") = "none"
        message.Style("display") = "none"
        td_huifu.Style("display") = ""
        btn_title.CssClass = "tabtitle"
        tbn_clumn.CssClass = "tabtitle"
        btn_yuanshi.CssClass = "titlemouseover"


        TabTitle0.Attributes("class") = "tabtitle"
        TabTitle1.Attributes("class") = "tabtitle"
        TabTitle2.Attributes("class") = "titlemouseover"
    End Sub

    ''' <summary>
    ''' Copies every form value into the component and saves it. Checked options are stored as 1 and
    ''' unchecked as 0, the same encoding Data_itemload tests with "= 1" when reading the style
    ''' back. Text-to-number conversions use CInt, so a blank or non-numeric height, row-count or
    ''' font-size value raises a conversion exception before Save is reached.
    ''' </summary>
    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        Dim ESWComObj As New ESWCom10.DataGridStyleClass
        With ESWComObj
            .Titbackcolor = txt_titbgcolor.Text.ToString.Trim
            .TitFontcolor = txt_titfontcolor.Text.ToString.Trim
            .TitFontname = cbo_fontname.SelectedValue.ToString.Trim
            .TitFontsize = CInt(cbo_fontsize.SelectedValue.ToString.Trim)
            .TitHeight = CInt(txt_height.Text.ToString.Trim)
            If rdo_boldYes.Checked = True Then
                .TFbold = 1
            Else
                .TFbold = 0
            End If
            If rdo_ItalicYes.Checked = True Then
                .TitItalic = 1
            Else
                .TitItalic = 0
            End If
            If rdo_OverlineYes.Checked = True Then
                .TitOverline = 1
            Else
                .TitOverline = 0
            End If
            If rdo_UnderlineYes.Checked = True Then
                .TitUnderline = 1
            Else
                .TitUnderline = 0
            End If
            If rdo_StrikeoutYes.Checked = True Then
                .TFstrikeout = 1
            Else
                .TFstrikeout = 0
            End If
            If (rdo_Center.Checked = True) Then
                .TitClrj = 1
            Else
                .TitClrj = 0
            End If
            .CInBackcolor = txt_colbgcolor.Text.ToString.Trim
            .CInFontcolor = txt_colfontcolor.Text.ToString.Trim
            .CInFontname = cbo_hfontname.SelectedValue.ToString.Trim
            .CInFontsize = CInt(cbo_hfontsize.SelectedValue.ToString.Trim)
            .CInHeight = CInt(txt_Hheight.Text.ToString.Trim)
            .CInRowNum = CInt(txt_rowmax.Text.ToString.Trim)
            .CInTurnOne = txt_jx1.Text.ToString.Trim
            .CInTurnTwo = txt_jx2.Text.ToString.Trim
            .CInSelect = txt_sel1.Text.ToString.Trim
            .CInOver = txt_sel2.Text.ToString.Trim
            If rdo_HBoldYes.Checked = True Then
                .CInBold = 1
            Else
                .CInBold = 0
            End If
            If rdo_HItalicYes.Checked = True Then
                .CInItalic = 1
            Else
                .CInItalic = 0
            End If
            If rdo_HOverlineYes.Checked = True Then
                .CInOverline = 1
            Else
                .CInOverline = 0
            End If
            If rdo_HUnderlineYes.Checked = True Then
                .CInUnderline = 1
            Else
                .CInUnderline = 0
            End If
            If rdo_HStrikeoutYes.Checked = True Then
                .CInStrikeout = 1
            Else
                .CInStrikeout = 0
            End If
            If rdo_HCenter.Checked = True Then
                .CInClrj = 1
            Else
                .CInClrj = 0
            End If
            ' rdo_yes (alternating colours) is saved as the style flag, and rdo_tbzh (full width)
            ' as the width flag. They correspond to turnflag and setHWeight, which Data_itemload
            ' reads.
            If rdo_yes.Checked = True Then
                .CInStyleFlag = 1
            Else
                .CInStyleFlag = 0
            End If
            If rdo_tbzh.Checked = True Then
                .CInWidthFlag = 1
            Else
                .CInWidthFlag = 0
            End If
            ' Save runs on the current connection state. Success shows S00554 and then calls
            ' publicCls.ReturnStr with the connection and this page. Failure shows S00555 followed
            ' by the component's errDesc.
            .conn(thisConn.m_state)
            If .Save() = True Then
                message.InnerHtml = mRm.GetString("S00554")
                Call publicCls.ReturnStr(thisConn, Me)
            Else
                message.InnerHtml = mRm.GetString("S00555") & "," & .errDesc
            End If
        End With
        ESWComObj = Nothing
    End Sub

End Class
