<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysTmpAuth" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>模板权限</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function whenReady(fn) { if (document.readyState == 'loading') document.addEventListener('DOMContentLoaded', fn); else fn(); }
    // Row cells in the order of the server's grd_col: 0 kind, 1 name, 3 dept ids, 4 dept names, 6-12 rights,
    // 13 read scope, 15 fill by sub, 17 editable and 18 hidden fields, 19 authId, 20 role or user id, 21 self update,
    // 22 fields the rights go by, 23-24 condition and its text, 25 authType.
    var cur = 0, deptRow = 0;
    function tbl() { return $('tbAcl'); }
    function showTab(n) { for (var i = 1; i <= 3; i++) $('tab' + i).style.display = i == n ? '' : 'none'; }
    function setCurruntRow(n) {
      whenReady(function () {
        var t = tbl();
        if (!t || !t.rows[n]) return;
        for (var i = 1; i < t.rows.length; i++) t.rows[i].style.backgroundColor = i == n ? '#fff5d7' : '';
        cur = n;
        $('selReadScope').value = t.rows[n].cells[13].innerText;
        $('chkSelf').checked = t.rows[n].cells[21].innerText == 'True';
        $('chkBySub').checked = t.rows[n].cells[15].innerText == 'True';
        showFlds(t.rows[n]);
      });
    }
    // The current row takes the entry's settings of the second tab.
    function putRow(col, v) { if (cur) tbl().rows[cur].cells[col].innerText = v; }
    // The field ids ("1,4") ticked in a field tree, or ticks them.
    function treeIds(tree, ids) {
      var l = [], c = $(tree).querySelectorAll('input[type=checkbox]');
      for (var i = 0; i < c.length; i++) {
        var id = c[i].nextElementSibling.getAttribute('data-id');
        if (id.charAt(0) != 'F') continue;
        if (ids != null) c[i].checked = (',' + ids + ',').indexOf(',' + id.substring(1) + ',') >= 0;
        if (c[i].checked) l.push(id.substring(1));
      }
      return l.join(',');
    }
    // The field tab of a row: 17 editable and 18 hidden fields (empty: all editable, none hidden), 22 the fields
    // ticked in selFld1-4, 23 the condition of chkFld5 with 24 its text txtDesc.
    function showFlds(r) {
      var v = function (i) { return r.cells[i].innerText; }, by = v(22) ? v(22).split(',') : [];
      $('selScope').value = v(17) ? 'sel' : 'all'; treeIds('tv2', v(17));
      $('selhideScope').value = v(18) ? 'sel' : 'none'; treeIds('tvTreeView', v(18));
      for (var i = 1; i <= 4; i++) { $('chkFld' + i).checked = i <= by.length; if (i <= by.length) $('selFld' + i).value = by[i - 1]; }
      $('chkFld5').checked = v(23) != ''; $('txtDesc').value = v(24);
    }
    function putFlds() {
      var by = [];
      for (var i = 1; i <= 4; i++) if ($('chkFld' + i).checked && by.indexOf($('selFld' + i).value) < 0) by.push($('selFld' + i).value);
      putRow(17, $('selScope').value == 'sel' ? treeIds('tv2') : '');
      putRow(18, $('selhideScope').value == 'sel' ? treeIds('tvTreeView') : '');
      putRow(22, by.join(','));
      putRow(23, $('chkFld5').checked ? $('txtDesc').value : '');
      putRow(24, $('txtDesc').value);
    }
    whenReady(function () { $('tab2').addEventListener('change', putFlds); $('tab3').addEventListener('change', putFlds); });
    function addRow(authType, id, name) {
      var t = tbl(), r = t.insertRow(-1), n = r.rowIndex;
      var v = [authType == 1 ? '用户' : '角色', name, '0', '', '全部部门', 'False', 'c', 'c', 'c', 'r', 'c', 'c', 'c',
               '0', 'False', 'False', 'False', '', '', '', id, 'False', '', '', '', String(authType)];
      for (var i = 0; i < v.length; i++) {
        var c = r.insertCell(-1);
        if (v[i] == 'c' || v[i] == 'r') c.innerHTML = "<input type='checkbox' id='chk'" + (v[i] == 'r' ? ' checked' : '') + ">";
        else c.innerText = v[i];
        if (i == 2 || i == 3 || i == 5 || i >= 13) c.style.display = 'none';
      }
      if (authType != 1) r.cells[4].innerHTML += "<input type='button' id='btn' value='...' onclick='openDept(" + n + "," + $('hidIsOuter').value + ")'>";
      r.onclick = function () { setCurruntRow(this.rowIndex); };
      setCurruntRow(n);
    }
    function addRoles() { window.open('ShowSelectRoles.aspx', 'pickRoles', 'width=480,height=360'); }
    function addUsers() { window.open('selectUsers.aspx?isShowChecked=1', 'pickUsers', 'width=640,height=520'); }
    function SetSelectRoles(ids, names) { if (ids) { var n = names.split(','); ids.split(',').forEach(function (id, i) { addRow(2, id, n[i]); }); } }
    function SetSelectUsers(ids, names) { if (ids) { var n = names.split(','); ids.split(',').forEach(function (id, i) { addRow(1, id, n[i]); }); } }
    function openDept(row, isOuter) {
      deptRow = row;
      window.open('sysSelectDepts.aspx?isAllowOuter=' + isOuter + '&dept=' + tbl().rows[row].cells[3].innerText, 'pickDept', 'width=360,height=480');
    }
    function SetSelectDepts(ids, names) {
      var r = tbl().rows[deptRow], b = r.cells[4].getElementsByTagName('input')[0];
      r.cells[3].innerText = ids;
      r.cells[4].innerText = ids ? names : '全部部门';
      if (b) r.cells[4].appendChild(b);
    }
    function delItem() { if (cur) { tbl().deleteRow(cur); cur = 0; setCurruntRow(1); } }
    // Ticks (or clears) the right chosen in selFld on every entry.
    function checkAll(on) {
      var col = { 'new': 6, 'upd': 7, 'del': 8, 'read': 9, 'print': 10, 'savelocal': 11, 'import': 12 }[$('selFld').value], t = tbl();
      for (var i = 1; col && t && i < t.rows.length; i++) t.rows[i].cells[col].getElementsByTagName('input')[0].checked = on;
    }
    function doSave() {
      var t = tbl(), rows = [];
      for (var i = 1; t && i < t.rows.length; i++) {
        var v = [];
        for (var j = 0; j < t.rows[i].cells.length; j++) {
          var c = t.rows[i].cells[j], box = c.getElementsByTagName('input')[0];
          v.push(box && box.type == 'checkbox' ? (box.checked ? 'True' : 'False') : c.innerText);
        }
        if (v[3] == '') v[4] = '';
        rows.push(v.join('|'));
      }
      $('hidData').value = rows.join('\n');
      __doPostBack('linkSave', '');
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table><tr>
      <td id="tdTab1" runat="server" onclick="showTab(1)"><span id="lblTab1" runat="server">授权对象</span></td>
      <td id="tdTab2" runat="server" onclick="showTab(2)"><span id="lblTab2" runat="server">读取范围</span></td>
      <td id="tdTab3" runat="server" onclick="showTab(3)"><span id="lblTab3" runat="server">字段</span></td>
    </tr></table>
    <div id="tab1" runat="server">
      <div id="divAcl" runat="server"></div>
      <select id="selFld" runat="server"></select> <asp:CheckBox ID="chkAll" runat="server" Text="全部" onclick="checkAll(this.checked)" />
    </div>
    <div id="tab2" runat="server">
      读取范围 <select id="selReadScope" runat="server" onchange="putRow(13, this.value)"></select><br />
      <asp:CheckBox ID="chkSelf" runat="server" Text="只能修改自己创建的" onclick="putRow(21, this.checked ? 'True' : 'False')" />
      <asp:CheckBox ID="chkBySub" runat="server" Text="下级填写" onclick="putRow(15, this.checked ? 'True' : 'False')" /><br />
      <asp:CheckBox ID="chkFld1" runat="server" /><select id="selFld1" runat="server"></select>
      <asp:CheckBox ID="chkFld2" runat="server" /><select id="selFld2" runat="server"></select>
      <asp:CheckBox ID="chkFld3" runat="server" /><select id="selFld3" runat="server"></select>
      <asp:CheckBox ID="chkFld4" runat="server" /><select id="selFld4" runat="server"></select>
      <asp:CheckBox ID="chkFld5" runat="server" /> <input type="text" id="txtDesc" runat="server" />
      <div id="divSelFld" runat="server">隐藏字段 <select id="selhideScope" runat="server"></select><ie:TreeView ID="tvTreeView" runat="server" /></div>
    </div>
    <div id="tab3" runat="server">
      <div id="divFld" runat="server">可修改字段 <select id="selScope" runat="server"></select> <asp:CheckBox ID="chkOnlySelf" runat="server" Text="仅自己" /><ie:TreeView ID="tv2" runat="server" /></div>
    </div>
    <input type="button" id="btnAddRole" runat="server" value="增加角色" onclick="addRoles()" />
    <input type="button" id="btnAddUser" runat="server" value="增加用户" onclick="addUsers()" />
    <input type="button" id="btnDelItem" runat="server" value="删除" onclick="delItem()" />
    <input type="button" id="btnAcl" runat="server" value="权限" onclick="showTab(1)" />
    <input type="button" id="btnSave" runat="server" value="保存" onclick="doSave()" />
    <input type="button" id="btnCancel" runat="server" value="取消" onclick="location.href = location.href" />
    <asp:LinkButton ID="linkSave" runat="server" />
    <input type="hidden" id="hidRoleIds" runat="server" />
    <input type="hidden" id="hidRoleNames" runat="server" />
    <input type="hidden" id="hidData" runat="server" />
    <input type="hidden" id="hidRtId" runat="server" />
    <input type="hidden" id="hidRtName" runat="server" />
    <input type="hidden" id="hidIsOuter" runat="server" />
  </form>
</body>
</html>
