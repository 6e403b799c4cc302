<%@ Page AutoEventWireup="false" Inherits="ESWeb10.AgentSet" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>代理设置</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function cellText(c) { return c.firstChild && c.firstChild.nodeType == 3 ? c.firstChild.nodeValue : ''; }

    // The picture next to a date box opens a date picker that writes yyyy-mm-dd into the box.
    function calendarInit(txtId, imgId) {
      var img = $(imgId);
      img.onclick = function () {
        var d = document.createElement('input');
        d.type = 'date';
        img.parentNode.insertBefore(d, img.nextSibling);
        d.onchange = function () { $(txtId).value = d.value; d.parentNode.removeChild(d); };
        if (d.showPicker) d.showPicker(); else d.focus();
      };
    }

    // The end date's picture is shown only when the deputies stop at an end date.
    function showEnd(b) { $('CalendarEnd').style.display = b ? '' : 'none'; }

    // Writes the deputies of the table into the hidden fields that the save reads:
    // ids, names and spheres (1: all templates) joined by ",", template ids joined by "|".
    function SyncHidden() {
      var tb = $('tbAgent'), ids = [], names = [], depts = [], tmpIds = [], tmps = [], sph = [];
      for (var i = 1; tb && i < tb.rows.length; i++) {
        var r = tb.rows[i];
        if (r.style.display == 'none') continue;
        ids.push(r.cells[0].textContent); tmpIds.push(r.cells[1].textContent);
        depts.push(r.cells[2].textContent); names.push(r.cells[3].textContent);
        sph.push(r.cells[4].getElementsByTagName('select')[0].value == 'all' ? '1' : '0');
        tmps.push(cellText(r.cells[5]));
      }
      $('hidIds').value = ids.join(','); $('hidNames').value = names.join(','); $('hidDepts').value = depts.join(',');
      $('hidTmpIds').value = $('hidAllTmpIds').value = tmpIds.join('|'); $('hidTmps').value = tmps.join('|');
      $('hidSphere').value = sph.join(',');
    }

    // Opens the template picker for a row of the table (row 0: the deputy being added).
    // A row set to all templates needs no picking.
    function OpenSeleteTmps(row, ids, names) {
      if (row > 0) {
        var r = $('tbAgent').rows[row];
        SyncHidden();
        if (r.cells[4].getElementsByTagName('select')[0].value == 'all') return;
        ids = r.cells[1].textContent; names = cellText(r.cells[5]);
      } else {
        ids = $('tb_TmpsId').value; names = $('tb_Tmps').value;
      }
      window.open('frmSelectTmp.aspx?row=' + row + '&Ids=' + encodeURIComponent(ids || '') + '&Names=' + encodeURIComponent(names || ''),
        'selTmps', 'width=560,height=420,scrollbars=1,resizable=1');
    }

    // Called by the template picker with the templates chosen for a row.
    function SetTmpsBack(row, ids, names) {
      if (row == 0) { $('tb_TmpsId').value = ids; $('tb_Tmps').value = names; return; }
      var r = $('tbAgent').rows[row], c = r.cells[5];
      r.cells[1].textContent = ids;
      if (c.firstChild && c.firstChild.nodeType == 3) c.firstChild.nodeValue = names;
      else c.insertBefore(document.createTextNode(names), c.firstChild);
      SyncHidden();
    }

    // Opens the user picker; its 确定 hands the ticked users to SetSelectUsers.
    function OpenSelectUser() {
      window.open('../sys/selectUsers.aspx', 'selUsers', 'width=640,height=480,scrollbars=1,resizable=1');
      return false;
    }

    // Called by the user picker: the users to add as deputies.
    function SetSelectUsers(ids, names, logins, deptNames) {
      if (ids) { $('tb_agentId').value = ids; $('tb_agentN').value = names; $('tb_deptN').value = deptNames; }
    }

    // Adds the chosen users (with the chosen templates, or all templates when none) to the table.
    function AddAgent() {
      var ids = $('tb_agentId').value.split(','), names = $('tb_agentN').value.split(','), depts = $('tb_deptN').value.split(',');
      var tb = $('tbAgent'), tmpIds = $('tb_TmpsId').value, tmps = $('tb_Tmps').value;
      for (var i = 0; i < ids.length; i++) {
        if (ids[i] == '' || ($('AG' + ids[i]) && $('AG' + ids[i]).style.display != 'none')) continue;
        if ($('AG' + ids[i])) $('AG' + ids[i]).id = '';
        var r = tb.insertRow(-1), n = tb.rows.length - 1;
        r.id = 'AG' + ids[i];
        for (var j = 0; j < 7; j++) r.insertCell(-1);
        r.cells[0].style.display = r.cells[1].style.display = 'none';
        r.cells[0].textContent = ids[i]; r.cells[1].textContent = tmpIds;
        r.cells[2].textContent = depts[i] || ''; r.cells[3].textContent = names[i] || '';
        r.cells[4].innerHTML = "<select onchange='OpenSeleteTmps(" + n + ")'><option value='all'>全部模板</option><option value='part'>部分模板</option></select>";
        r.cells[4].firstChild.value = tmpIds ? 'part' : 'all';
        r.cells[5].innerHTML = "<input type='button' value='...' onclick='OpenSeleteTmps(" + n + ")'>";
        if (tmps) r.cells[5].insertBefore(document.createTextNode(tmps), r.cells[5].firstChild);
        r.cells[6].innerHTML = "<input type='button' value='删除' class='btn' onclick=\"DelAgent('" + r.id + "')\">";
      }
      $('tb_agentId').value = $('tb_agentN').value = $('tb_deptN').value = $('tb_TmpsId').value = $('tb_Tmps').value = '';
      SyncHidden();
    }

    // Takes a deputy off the table; rows stay in place so the row numbers of the others hold.
    function DelAgent(rowId) {
      $(rowId).style.display = 'none';
      SyncHidden();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <h3>代理设置</h3>
    <table>
      <tr><td>代理人</td><td>
        <asp:TextBox ID="tb_agentN" runat="server" ReadOnly="true" /> <asp:TextBox ID="tb_deptN" runat="server" ReadOnly="true" />
        <asp:TextBox ID="tb_agentId" runat="server" style="display:none" /><asp:TextBox ID="tb_deptId" runat="server" style="display:none" />
        <asp:LinkButton ID="btnAddUser" runat="server" CausesValidation="false" OnClientClick="return OpenSelectUser();">选择代理人</asp:LinkButton>
      </td></tr>
      <tr><td>代理模板</td><td>
        <asp:TextBox ID="tb_Tmps" runat="server" ReadOnly="true" /><asp:TextBox ID="tb_TmpsId" runat="server" style="display:none" />
        <asp:LinkButton ID="btnAddTmps" runat="server" CausesValidation="false" OnClientClick="OpenSeleteTmps(0); return false;">选择模板</asp:LinkButton>
        （不选为全部模板）
      </td></tr>
      <tr><td></td><td><input type="button" id="btnAdd" runat="server" value="添加" onclick="AddAgent()" /></td></tr>
    </table>
    <div id="divAgents" runat="server"></div>
    <table id="tb_set" runat="server">
      <tr><td>开始日期</td><td><asp:TextBox ID="txtBeginDate" runat="server" /> <img id="CalendarBegin" runat="server" alt="" /></td></tr>
      <tr><td>结束方式</td><td>
        <input type="radio" id="rdoNoDate" name="rdoEnd" runat="server" onclick="showEnd(false)" />不设结束日期
        <input type="radio" id="rdoAuto" name="rdoEnd" runat="server" onclick="showEnd(true)" />到结束日期自动结束
      </td></tr>
      <tr><td>结束日期</td><td><asp:TextBox ID="txtEndDate" runat="server" /> <img id="CalendarEnd" runat="server" alt="" /></td></tr>
    </table>
    <asp:Button ID="btn_save" runat="server" Text="保存" CausesValidation="false" />
    <asp:Button ID="tbn_revoke" runat="server" Text="撤消代理" CausesValidation="false" />
    <input type="hidden" id="hidIds" runat="server" />
    <input type="hidden" id="hidNames" runat="server" />
    <input type="hidden" id="hidDepts" runat="server" />
    <input type="hidden" id="hidDeptNames" runat="server" />
    <input type="hidden" id="hidTmpIds" runat="server" />
    <input type="hidden" id="hidTmps" runat="server" />
    <input type="hidden" id="hidSphere" runat="server" />
    <input type="hidden" id="hidAllTmpIds" runat="server" />
  </form>
</body>
</html>
