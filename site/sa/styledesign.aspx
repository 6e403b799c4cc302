<%@ Page AutoEventWireup="false" Inherits="ESWeb10.styledesign" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>列表样式</title>
  <link rel="stylesheet" href="../css/site.css" />
  <style type="text/css">
    .tabtitle { background: #e8eef4; border: 1px solid #c9d7e4; cursor: pointer; }
    .titlemouseover { background: #c9d7e4; border: 1px solid #8aa4bf; font-weight: bold; cursor: pointer; }
    .swatch { width: 20px; border: 1px solid #999; }
  </style>
  <script type="text/javascript">
    // Each small box beside a colour shows that colour.
    function paintSwatches() {
      var pairs = [['txt_titbgcolor', 'txt_bgcolor'], ['txt_titfontcolor', 'txt_fontcolor'], ['txt_colbgcolor', 'txt_hbgcolor'],
        ['txt_colfontcolor', 'txt_hfontcolor'], ['txt_jx1', 'txt_jxtb1'], ['txt_jx2', 'txt_jxtb2'], ['txt_sel1', 'Textbox2'], ['txt_sel2', 'Textbox3']];
      for (var i = 0; i < pairs.length; i++) {
        var c = document.getElementById(pairs[i][0]), s = document.getElementById(pairs[i][1]);
        if (c && s) s.style.backgroundColor = c.value;
      }
    }
    // Alternating colours and the selection/hover colours exclude each other.
    function showTurn(b) {
      var t = ['pnl_turn', 'pnl_turn2', 'pnl_turn3', 'pnl_turn4'], s = ['pnl_sel', 'pnl_sel2', 'pnl_sel3', 'pnl_sel4'];
      for (var i = 0; i < 4; i++) {
        document.getElementById(t[i]).style.display = b ? '' : 'none';
        document.getElementById(s[i]).style.display = b ? 'none' : '';
      }
    }
  </script>
</head>
<body onload="paintSwatches()">
  <form id="Form1" runat="server" onchange="paintSwatches()">
    <table cellspacing="0">
      <tr>
        <td id="TabTitle0" runat="server"><asp:Button ID="btn_title" runat="server" Text="表头样式" CausesValidation="false" /></td>
        <td id="TabTitle1" runat="server"><asp:Button ID="tbn_clumn" runat="server" Text="数据行样式" CausesValidation="false" /></td>
        <td id="TabTitle2" runat="server"><asp:Button ID="btn_yuanshi" runat="server" Text="默认样式" CausesValidation="false" /></td>
        <td id="aa" runat="server"></td>
      </tr>
    </table>
    <div id="Tabs0" runat="server">
      <table>
        <tr><td>背景颜色</td><td><asp:TextBox ID="txt_titbgcolor" runat="server" /> <asp:TextBox ID="txt_bgcolor" runat="server" ReadOnly="true" CssClass="swatch" /></td></tr>
        <tr><td>字体颜色</td><td><asp:TextBox ID="txt_titfontcolor" runat="server" /> <asp:TextBox ID="txt_fontcolor" runat="server" ReadOnly="true" CssClass="swatch" /></td></tr>
        <tr><td>字体</td><td><asp:DropDownList ID="cbo_fontname" runat="server" /></td></tr>
        <tr><td>字号</td><td><asp:DropDownList ID="cbo_fontsize" runat="server">
          <asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem>
          <asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>18</asp:ListItem>
          <asp:ListItem>20</asp:ListItem><asp:ListItem>24</asp:ListItem></asp:DropDownList></td></tr>
        <tr><td>加粗</td><td><input type="radio" id="rdo_boldYes" name="bold" runat="server" />是 <input type="radio" id="rdo_boldNo" name="bold" runat="server" />否</td></tr>
        <tr><td>倾斜</td><td><input type="radio" id="rdo_ItalicYes" name="italic" runat="server" />是 <input type="radio" id="rdo_ItalicNo" name="italic" runat="server" />否</td></tr>
        <tr><td>上划线</td><td><input type="radio" id="rdo_OverlineYes" name="overline" runat="server" />是 <input type="radio" id="rdo_OverlineNo" name="overline" runat="server" />否</td></tr>
        <tr><td>下划线</td><td><input type="radio" id="rdo_UnderlineYes" name="underline" runat="server" />是 <input type="radio" id="rdo_UnderlineNo" name="underline" runat="server" />否</td></tr>
        <tr><td>删除线</td><td><input type="radio" id="rdo_StrikeoutYes" name="strikeout" runat="server" />是 <input type="radio" id="rdo_StrikeoutNo" name="strikeout" runat="server" />否</td></tr>
        <tr><td>行高</td><td><asp:TextBox ID="txt_height" runat="server" /></td></tr>
        <tr><td>对齐</td><td><input type="radio" id="rdo_Center" name="align" runat="server" />居中 <input type="radio" id="rdo_Left" name="align" runat="server" />左对齐</td></tr>
      </table>
    </div>
    <div id="Tabs1" runat="server" style="display:none">
      <table>
        <tr><td>背景颜色</td><td><asp:TextBox ID="txt_colbgcolor" runat="server" /> <asp:TextBox ID="txt_hbgcolor" runat="server" ReadOnly="true" CssClass="swatch" /></td></tr>
        <tr><td>字体颜色</td><td><asp:TextBox ID="txt_colfontcolor" runat="server" /> <asp:TextBox ID="txt_hfontcolor" runat="server" ReadOnly="true" CssClass="swatch" /></td></tr>
        <tr><td>字体</td><td><asp:DropDownList ID="cbo_hfontname" runat="server" /></td></tr>
        <tr><td>字号</td><td><asp:DropDownList ID="cbo_hfontsize" runat="server">
          <asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem>
          <asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>18</asp:ListItem>
          <asp:ListItem>20</asp:ListItem><asp:ListItem>24</asp:ListItem></asp:DropDownList></td></tr>
        <tr><td>加粗</td><td><input type="radio" id="rdo_HBoldYes" name="hbold" runat="server" />是 <input type="radio" id="rdo_HBoldNo" name="hbold" runat="server" />否</td></tr>
        <tr><td>倾斜</td><td><input type="radio" id="rdo_HItalicYes" name="hitalic" runat="server" />是 <input type="radio" id="rdo_HItalicNo" name="hitalic" runat="server" />否</td></tr>
        <tr><td>上划线</td><td><input type="radio" id="rdo_HOverlineYes" name="hoverline" runat="server" />是 <input type="radio" id="rdo_HOverlineNo" name="hoverline" runat="server" />否</td></tr>
        <tr><td>下划线</td><td><input type="radio" id="rdo_HUnderlineYes" name="hunderline" runat="server" />是 <input type="radio" id="rdo_HUnderlineNo" name="hunderline" runat="server" />否</td></tr>
        <tr><td>删除线</td><td><input type="radio" id="rdo_HStrikeoutYes" name="hstrikeout" runat="server" />是 <input type="radio" id="rdo_HStrikeoutNo" name="hstrikeout" runat="server" />否</td></tr>
        <tr><td>行高</td><td><asp:TextBox ID="txt_Hheight" runat="server" /></td></tr>
        <tr><td>对齐</td><td><input type="radio" id="rdo_HCenter" name="halign" runat="server" />居中 <input type="radio" id="rdo_HLeft" name="halign" runat="server" />左对齐</td></tr>
        <tr><td>行颜色交替</td><td><input type="radio" id="rdo_yes" name="turn" runat="server" onclick="showTurn(true)" />是 <input type="radio" id="rdo_no" name="turn" runat="server" onclick="showTurn(false)" />否</td></tr>
        <tr><td><asp:Panel ID="pnl_turn" runat="server">交替颜色一</asp:Panel></td>
          <td><asp:Panel ID="pnl_turn3" runat="server"><asp:TextBox ID="txt_jx1" runat="server" /> <asp:TextBox ID="txt_jxtb1" runat="server" ReadOnly="true" CssClass="swatch" /></asp:Panel></td></tr>
        <tr><td><asp:Panel ID="pnl_turn2" runat="server">交替颜色二</asp:Panel></td>
          <td><asp:Panel ID="pnl_turn4" runat="server"><asp:TextBox ID="txt_jx2" runat="server" /> <asp:TextBox ID="txt_jxtb2" runat="server" ReadOnly="true" CssClass="swatch" /></asp:Panel></td></tr>
        <tr><td><asp:Panel ID="pnl_sel" runat="server">选中行颜色</asp:Panel></td>
          <td><asp:Panel ID="pnl_sel3" runat="server"><asp:TextBox ID="txt_sel1" runat="server" /> <asp:TextBox ID="Textbox2" runat="server" ReadOnly="true" CssClass="swatch" /></asp:Panel></td></tr>
        <tr><td><asp:Panel ID="pnl_sel2" runat="server">鼠标经过颜色</asp:Panel></td>
          <td><asp:Panel ID="pnl_sel4" runat="server"><asp:TextBox ID="txt_sel2" runat="server" /> <asp:TextBox ID="Textbox3" runat="server" ReadOnly="true" CssClass="swatch" /></asp:Panel></td></tr>
        <tr><td>列宽</td><td><input type="radio" id="rdo_tbzh" name="width" runat="server" />占满整行 <input type="radio" id="rdo_tbgd" name="width" runat="server" />按内容</td></tr>
        <tr><td>每页行数</td><td><asp:TextBox ID="txt_rowmax" runat="server" /></td></tr>
      </table>
    </div>
    <div id="Tabs2" runat="server" style="display:none">
      <p>恢复为默认样式后，下次登录时列表使用默认样式。</p>
    </div>
    <table id="tb_left" runat="server">
      <tr>
        <td id="td_huifu" runat="server" style="display:none"><asp:Button ID="btn_huifu" runat="server" Text="恢复默认" CausesValidation="false" /></td>
        <td id="td_save" runat="server"><asp:Button ID="btn_save" runat="server" Text="保存" CausesValidation="false" /></td>
        <td id="td_ll" runat="server"><asp:Button ID="btn_ll" runat="server" Text="预览" CausesValidation="false" /></td>
        <td id="message" runat="server" class="status"></td>
      </tr>
    </table>
    <asp:Panel ID="panelMain" runat="server">
      <table width="100%"><tr><td id="td_db" runat="server">
        <asp:DataGrid ID="dbgrid1" runat="server" AllowPaging="true" EnableViewState="false" />
      </td></tr></table>
    </asp:Panel>
  </form>
</body>
</html>
