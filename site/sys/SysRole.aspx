<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysRole" %>
<%@ Register TagPrefix="ie" Namespace="Microsoft.Web.UI.WebControls" Assembly="Microsoft.Web.UI.WebControls" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>角色</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function whenReady(fn) { if (document.readyState == 'loading') document.addEventListener('DOMContentLoaded', fn); else fn(); }
    // Shows page n: 1 name and departments, 2 the superior role and the users (tab2 and tab3).
    function showState(n) {
      whenReady(function () { $('tab1').style.display = n == 1 ? '' : 'none'; $('tab2').style.display = $('tab3').style.display = n == 2 ? '' : 'none'; });
    }
    // The members listed now: hidAclUsers, else the grid's ids.
    function memberIds() {
      var v = $('hidAclUsers').value, l = [], t = $('grd');
      if (v == 'null') return [];
      if (v != '') return v.split(',');
      for (var i = 1; t && i < t.rows.length; i++) l.push(t.rows[i].cells[1].innerText.trim());
      return l;
    }
    function setMembers(l) { $('hidAclUsers').value = l.length ? l.join(',') : 'null'; __doPostBack('btnAddUser', ''); }
    function addUsers() {
      window.open('selectUsers.aspx?isShowChecked=1&Ids=' + memberIds().join(',') + '&builtInIds=' + $('builtInIds').value, 'pickUsers', 'width=640,height=520');
    }
    // The picker's answers.
    function SetSelectUsers(ids) { setMembers(ids == '' ? [] : ids.split(',')); }
    function SetSelectDepts(ids, names) { $('hidDeptIds').value = ids; $('txtDept').value = names; }
    function delUsers() {
      var t = $('grd'), drop = [];
      for (var i = 1; t && i < t.rows.length; i++) {
        var c = t.rows[i].cells[0].getElementsByTagName('input')[0];
        if (c.checked && !c.disabled) drop.push(t.rows[i].cells[1].innerText.trim());
      }
      setMembers(memberIds().filter(function (id) { return drop.indexOf(id) < 0; }));
    }
    // The superior role's choices follow the radio buttons.
    function syncState() {
      var sup = $('rdoRoleSuper').checked;
      $('selRoles').disabled = !sup;
      $('txtDept').disabled = $('btnSelDept').disabled = !(sup && $('rdotxtDept').checked);
    }
    whenReady(function () {
      var r = document.querySelectorAll('input[type=radio]');
      for (var i = 0; i < r.length; i++) r[i].addEventListener('click', syncState);
    });
    function selectDept() { window.open('sysSelectDepts.aspx?noMulti=1&dept=' + $('hidDeptIds').value, 'pickDept', 'width=360,height=480'); }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <div>
      <a href="javascript:showState(1)">基本信息</a> | <a href="javascript:showState(2)">上级角色和用户</a>
    </div>
    <div id="tab1" runat="server">
      <table>
        <tr><td>角色名称</td><td><input type="text" id="txtName" runat="server" /></td></tr>
        <tr><td>描述</td><td><input type="text" id="txtDesc" runat="server" /></td></tr>
        <tr><td>适用部门</td><td>
          <asp:RadioButton ID="rdoAllDept" runat="server" GroupName="dept" Text="所有部门" Checked="true" />
          <asp:RadioButton ID="rdoCheckDept" runat="server" GroupName="dept" Text="选定部门" />
          <ie:TreeView ID="tvDept" runat="server" />
        </td></tr>
      </table>
    </div>
    <div id="tab2" runat="server" style="display:none">
      <asp:RadioButton ID="rdoNoSuper" runat="server" GroupName="super" Text="无上级角色" Checked="true" /><br />
      <asp:RadioButton ID="rdoRoleSuper" runat="server" GroupName="super" Text="上级角色" />
      <select id="selRoles" runat="server"></select>
      <asp:Panel ID="pnlAnd" runat="server">
        <asp:RadioButton ID="rdoAnyDept" runat="server" GroupName="superDept" Text="任意部门" Checked="true" />
        <asp:RadioButton ID="rdoSameDept" runat="server" GroupName="superDept" Text="同一部门" />
        <asp:RadioButton ID="rdotxtDept" runat="server" GroupName="superDept" Text="指定部门" />
        <input type="text" id="txtDept" runat="server" />
        <input type="button" id="btnSelDept" runat="server" value="..." onclick="selectDept()" />
      </asp:Panel>
    </div>
    <div id="tab3" runat="server" style="display:none">
      <div id="divAclUsers" runat="server">
        <asp:DataGrid ID="grd" runat="server">
          <Columns>
            <asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn>
          </Columns>
        </asp:DataGrid>
      </div>
      <input type="button" id="btnAdd" runat="server" value="增加" onclick="addUsers()" />
      <input type="button" id="btnDel" runat="server" value="删除" onclick="delUsers()" />
    </div>
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
    <asp:LinkButton ID="btnAddUser" runat="server" />
    <input type="hidden" id="hidBuiltIn" runat="server" />
    <input type="hidden" id="hidDeptIds" runat="server" />
    <input type="hidden" id="hidUserIds" runat="server" />
    <input type="hidden" id="hidUserNames" runat="server" />
    <input type="hidden" id="hidLogins" runat="server" />
    <input type="hidden" id="hidDeptNms" runat="server" />
    <input type="hidden" id="hidIsOuter" runat="server" />
    <input type="hidden" id="hidAclUsers" runat="server" />
    <input type="hidden" id="builtInIds" runat="server" />
  </form>
</body>
</html>
