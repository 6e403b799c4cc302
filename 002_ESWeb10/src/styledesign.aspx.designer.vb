Partial Public Class styledesign

    '''<summary>
    '''btn_title control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_title As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TabTitle0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabTitle0 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''tbn_clumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tbn_clumn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TabTitle1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabTitle1 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''btn_yuanshi control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_yuanshi As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TabTitle2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TabTitle2 As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''aa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents aa As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''txt_titbgcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_titbgcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_bgcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_bgcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_titfontcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_titfontcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_fontcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_fontcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cbo_fontname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbo_fontname As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbo_fontsize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbo_fontsize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rdo_boldYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_boldYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_boldNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_boldNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_ItalicYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_ItalicYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_ItalicNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_ItalicNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_OverlineYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_OverlineYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_OverlineNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_OverlineNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_UnderlineYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_UnderlineYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_UnderlineNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_UnderlineNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_StrikeoutYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_StrikeoutYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_StrikeoutNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_StrikeoutNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txt_height control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_height As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rdo_Center control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_Center As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_Left control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_Left As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''Tabs0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Tabs0 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txt_colbgcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_colbgcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_hbgcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_hbgcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_colfontcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_colfontcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_hfontcolor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_hfontcolor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cbo_hfontname control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbo_hfontname As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cbo_hfontsize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cbo_hfontsize As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rdo_HBoldYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HBoldYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HBoldNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HBoldNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HItalicYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HItalicYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HItalicNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HItalicNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HOverlineYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HOverlineYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HOverlineNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HOverlineNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HUnderlineYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HUnderlineYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HUnderlineNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HUnderlineNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HStrikeoutYes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HStrikeoutYes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HStrikeoutNo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HStrikeoutNo As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txt_Hheight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_Hheight As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''rdo_HCenter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HCenter As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_HLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_HLeft As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_yes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_yes As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_no control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_no As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''pnl_turn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_turn As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txt_jx1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_jx1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_jxtb1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_jxtb1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnl_turn3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_turn3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnl_turn2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_turn2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txt_jx2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_jx2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txt_jxtb2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_jxtb2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnl_turn4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_turn4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnl_sel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_sel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txt_sel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_sel1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Textbox2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Textbox2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnl_sel3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_sel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnl_sel2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_sel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txt_sel2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_sel2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Textbox3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Textbox3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnl_sel4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnl_sel4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''rdo_tbzh control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_tbzh As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''rdo_tbgd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdo_tbgd As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''txt_rowmax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txt_rowmax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Tabs1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Tabs1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Tabs2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Tabs2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''tb_left control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tb_left As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''btn_huifu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_huifu As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''td_huifu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_huifu As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''btn_save control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_save As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''td_save control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_save As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''btn_ll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btn_ll As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''td_ll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_ll As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''message control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents message As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''dbgrid1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dbgrid1 As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''panelMain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panelMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''td_db control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents td_db As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    '''<remarks>
    '''Auto-generated property.
    '''</remarks>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
