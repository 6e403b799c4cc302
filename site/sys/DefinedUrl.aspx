<%@ Page AutoEventWireup="false" Inherits="ESWeb10.DefinedUrl" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>自定义链接</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    var roles = [];   // {id, name, deptIds, deptNames} of each role that may use the link
    function drawRoles() {
      var h = '<table>';
      roles.forEach(function (r, i) {
        h += '<tr><td>' + r.name + '</td><td>' + (r.deptNames || '全部部门') +
          ' <input type="button" value="..." onclick="pickDepts(' + i + ')" /> <input type="button" value="删除" onclick="dropRole(' + i + ')" /></td></tr>';
      });
      $('divRoles').innerHTML = h + '</table>';
      $('hidRoleIds').value = roles.map(function (r) { return r.id; }).join(',');
      $('hidRoleNames').value = roles.map(function (r) { return r.name; }).join(',');
    }
    // The server's access list: role ids and names by ",", their departments by "|" (ids and names by "," within).
    function ShowLinkAcl(roleIds, roleNames, deptIds, deptNames) {
      var ids = roleIds ? roleIds.split(',') : [], n = roleNames.split(','), di = deptIds.split('|'), dn = deptNames.split('|');
      roles = ids.map(function (id, i) { return { id: id, name: n[i], deptIds: di[i] || '', deptNames: dn[i] || '' }; });
      drawRoles();
    }
    function pickRoles() { window.open('ShowSelectRoles.aspx?Ids=' + $('hidRoleIds').value, 'pickRoles', 'width=480,height=360'); }
    function SetSelectRoles(ids, names) {
      var n = names.split(','), old = roles;
      roles = (ids ? ids.split(',') : []).map(function (id, i) {
        var k = old.filter(function (r) { return r.id == id; })[0];
        return k || { id: id, name: n[i], deptIds: '', deptNames: '' };
      });
      drawRoles();
    }
    function dropRole(i) { roles.splice(i, 1); drawRoles(); }
    function pickDepts(i) {
      window.open('ShowSelectDepts.aspx?row=' + i + '&Ids=' + roles[i].deptIds + '&Nms=' + encodeURIComponent(roles[i].deptNames), 'pickDepts', 'width=480,height=480');
    }
    function SetSelectDepts(ids, names, row) { roles[row].deptIds = ids; roles[row].deptNames = names; drawRoles(); }
    function pickClass() {
      window.open('ShowRtClass.aspx?sRtClass=' + encodeURIComponent($('hidRtClass').value) + '&sRtClassId=' + $('hidTmpClassId').value, 'pickClass', 'width=360,height=480');
    }
    function SetRtClass(fullName, id) {
      $('hidRtClass').value = fullName;
      $('hidTmpClassId').value = id;
      $('txtRtClass').value = fullName.split(',').pop();
    }
    // Checked before the form goes: a name, an address and at least one role; the access list goes into hidRoles/hidDepts.
    function checkUrlData() {
      if ($('txtUrlName').value.replace(/\s/g, '') == '') { alert('链接名称不能为空。'); return false; }
      if ($('txtUrlPath').value.replace(/\s/g, '') == '') { alert('链接地址不能为空。'); return false; }
      if (roles.length == 0) { alert('请选择可使用该链接的角色。'); return false; }
      $('hidRoles').value = roles.map(function (r) { return r.id + '|' + r.name; }).join(':');
      $('hidDepts').value = roles.map(function (r) { return r.deptIds + '|' + r.deptNames; }).join(':');
      return true;
    }
    function GoDefinedUrlList() {
      location.href = 'DefinedUrlList.aspx?sSendDgridCurPage=' + $('hidDridCurPage').value + '&sSendDgridSortExp=' + encodeURIComponent($('hidDridSortExp').value);
    }
    function IsAddNextRecord() {
      if (confirm('继续增加链接？')) location.href = 'DefinedUrl.aspx?sType=AddRs'; else GoDefinedUrlList();
    }
    function clearForm() {
      ['txtUrlName', 'txtUrlPath', 'txtUrlDes', 'txtRtClass', 'hidRtClass', 'hidTmpClassId'].forEach(function (id) { $(id).value = ''; });
      roles = []; drawRoles();
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table>
      <tr><td>类别</td><td><asp:TextBox ID="txtRtClass" runat="server" ReadOnly="true" /> <input type="button" value="..." onclick="pickClass()" /></td></tr>
      <tr><td>链接名称</td><td><asp:TextBox ID="txtUrlName" runat="server" /></td></tr>
      <tr><td>地址</td><td><asp:TextBox ID="txtUrlPath" runat="server" Columns="50" /></td></tr>
      <tr><td>参数</td><td><asp:DataGrid ID="grd" runat="server" /></td></tr>
      <tr><td>说明</td><td><asp:TextBox ID="txtUrlDes" runat="server" Columns="50" /></td></tr>
      <tr><td>显示</td><td><asp:DropDownList ID="cboIsView" runat="server" /></td></tr>
      <tr><td>新窗口打开</td><td><asp:DropDownList ID="cboIsOpen" runat="server" /></td></tr>
      <tr><td>角色 <input type="button" value="..." onclick="pickRoles()" /></td><td><div id="divRoles" runat="server"></div></td></tr>
    </table>
    <asp:Button ID="btnSave" runat="server" Text="保存" />
    <input type="button" id="cmdClear" runat="server" value="清空" onclick="clearForm()" />
    <input type="hidden" id="hidRtClass" runat="server" />
    <input type="hidden" id="hidsType" runat="server" />
    <input type="hidden" id="hidLinkid" runat="server" />
    <input type="hidden" id="hidDridCurPage" runat="server" />
    <input type="hidden" id="hidDridSortExp" runat="server" />
    <input type="hidden" id="hidRoleIds" runat="server" />
    <input type="hidden" id="hidRoleNames" runat="server" />
    <input type="hidden" id="hidDeptIds" runat="server" />
    <input type="hidden" id="hidDeptNames" runat="server" />
    <input type="hidden" id="hidRoles" runat="server" />
    <input type="hidden" id="hidDepts" runat="server" />
    <input type="hidden" id="hidTmpClassId" runat="server" />
  </form>
</body>
</html>
