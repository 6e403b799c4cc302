<%@ Page AutoEventWireup="false" Inherits="ESWeb10.popupList" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" /><title>选择</title><link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // The list: a click on a row picks it (with multiSel, rows are ticked). OK hands the cells to
    // fill back to the opener: for each of moArrV (t, r, c, v = column of the list, rtfid), the
    // value of the picked row; several picked rows fill downwards (miTabStyle 1) or rightwards (2).
    var grid = {};
    function initDtGrid(id, tabStyle, multiSel) {
      grid = { id: id, tabStyle: tabStyle, multiSel: multiSel };
      var t = document.getElementById(id);
      if (!t) return;
      for (var i = 1; i < t.rows.length; i++) t.rows[i].onclick = function () { pickRow(this); };
      var all = document.getElementById('chkAll');
      if (all) all.onclick = function () { for (var i = 1; i < t.rows.length; i++) markRow(t.rows[i], all.checked); };
    }
    function markRow(row, on) {
      row.picked = on;
      row.style.backgroundColor = on ? '#FFE8A0' : '';
      var b = row.cells[0].getElementsByTagName('input')[0];
      if (b) b.checked = on;
    }
    function pickRow(row) {
      var t = document.getElementById(grid.id);
      if (!grid.multiSel) for (var i = 1; i < t.rows.length; i++) markRow(t.rows[i], false);
      markRow(row, !row.picked);
    }
    function doOk() {
      var t = document.getElementById(grid.id), rows = [], cells = [];
      if (t) for (var i = 1; i < t.rows.length; i++) if (t.rows[i].picked) rows.push(t.rows[i]);
      if (rows.length == 0) { alert('请先选择一行。'); return; }
      if (miTabNum > 0 && rows.length > miTabNum) rows = rows.slice(0, miTabNum);
      for (var k = 0; k < rows.length; k++)
        for (var j = 0; j < moArrV.length; j++) {
          var a = moArrV[j], cell = rows[k].cells[a.v];
          cells.push({ t: a.t, r: a.r + (miTabStyle == 1 ? k : 0), c: a.c + (miTabStyle == 2 ? k : 0), rtfid: a.rtfid,
                       v: cell.hasAttribute('v') ? '' : cell.textContent });
        }
      window.returnValue = cells;
      if (window.opener && window.opener.setListValues) window.opener.setListValues(cells);
      window.close();
    }
    function doCancel() { window.returnValue = null; window.close(); }
    function openFilter() {
      var name = new URLSearchParams(location.search).get('name');
      window.open('dataFilter.aspx?tbName=' + encodeURIComponent(name), 'dataFilter', 'width=640,height=400');
    }
  </script>
</head>
<body>
  <form id="frmDataList" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" EnablePartialRendering="false" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
    <table style="width:100%"><tr>
      <td id="tdSearch" runat="server" style="width:180px;vertical-align:top">
        <asp:TreeView ID="tv" runat="server" />
      </td>
      <td id="tdImg" runat="server" style="width:4px"></td>
      <td style="vertical-align:top">
        <p><%# msdesc %> <%# msdesc1 %></p>
        <asp:Panel ID="Panel1" runat="server">
          <asp:Label ID="Label1" runat="server" Text="共" /> <asp:Label ID="lblRecordNum" runat="server" /> 条，
          <asp:LinkButton ID="btnFirst" runat="server" CommandArgument="first" OnCommand="PageChange" Text="首页" /><asp:Label ID="lblFirst" runat="server" Text="首页" />
          <asp:LinkButton ID="btnPre" runat="server" CommandArgument="pre" OnCommand="PageChange" Text="上页" /><asp:Label ID="lblPre" runat="server" Text="上页" />
          <asp:LinkButton ID="btnNext" runat="server" CommandArgument="next" OnCommand="PageChange" Text="下页" /><asp:Label ID="lblNext" runat="server" Text="下页" />
          <asp:LinkButton ID="btnLast" runat="server" CommandArgument="last" OnCommand="PageChange" Text="尾页" /><asp:Label ID="lblLast" runat="server" Text="尾页" />
          第 <asp:Label ID="lblCurPage" runat="server" />/<asp:Label ID="lblPageNum" runat="server" /> 页
          <asp:TextBox ID="txtCurPage" runat="server" Columns="3" /> <asp:Button ID="btnGo" runat="server" Text="转到" />
          每页 <asp:TextBox ID="txtPageSize" runat="server" Columns="3" AutoPostBack="true" /> 条
          <input type="button" value="条件…" onclick="openFilter()" /> <asp:Button ID="btnSearch" runat="server" Text="查询" />
        </asp:Panel>
        <asp:DataGrid ID="dtGrid" runat="server" AllowSorting="true" OnSortCommand="dataGridSort" CssClass="grid" />
      </td>
    </tr></table>
    <asp:HiddenField ID="hidCond" runat="server" />
    </ContentTemplate></asp:UpdatePanel>
    <p><input type="button" id="btnOk" runat="server" value="确定" onclick="doOk()" causesvalidation="false" />
      <input type="button" id="btnCancel" runat="server" value="取消" onclick="doCancel()" causesvalidation="false" /></p>
  </form>
</body>
</html>
