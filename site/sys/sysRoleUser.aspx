<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysRoleUser" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>角色用户</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function $(id) { return document.getElementById(id); }
    function rows() { var t = $('grd'), l = []; for (var i = 1; t && i < t.rows.length; i++) l.push(t.rows[i]); return l; }
    // The users listed now: hidAclUsers, else the grid's ids.
    function memberIds() {
      var v = $('hidAclUsers').value;
      if (v == 'null') return [];
      if (v != '') return v.split(',');
      return rows().map(function (r) { return r.cells[1].innerText.trim(); });
    }
    function setMembers(l) { $('hidAclUsers').value = l.length ? l.join(',') : 'null'; __doPostBack('refreshSelf', ''); }
    function addUsers() {
      window.open('selectUsers.aspx?isShowChecked=1&Ids=' + memberIds().join(',') + '&builtInIds=' + $('hidBuiltIn').value, 'pickUsers', 'width=640,height=520');
    }
    function SetSelectUsers(ids) { setMembers(ids == '' ? [] : ids.split(',')); }
    function delUsers() {
      var drop = rows().filter(function (r) { var c = r.cells[0].getElementsByTagName('input')[0]; return c.checked && !c.disabled; })
        .map(function (r) { return r.cells[1].innerText.trim(); });
      setMembers(memberIds().filter(function (id) { return drop.indexOf(id) < 0; }));
    }
    function checkAll(on) {
      rows().forEach(function (r) { var c = r.cells[0].getElementsByTagName('input')[0]; if (!c.disabled) c.checked = on; });
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    角色 <input type="text" id="txtName" runat="server" /> <span id="lblCount" runat="server"></span>
    <div><asp:CheckBox ID="chkAll" runat="server" Text="全选" onclick="checkAll(this.checked)" /></div>
    <div id="divUsers" runat="server">
      <asp:DataGrid ID="grd" runat="server">
        <Columns>
          <asp:TemplateColumn><ItemTemplate> <input type="checkbox" id="chk" runat="server" /></ItemTemplate></asp:TemplateColumn>
        </Columns>
      </asp:DataGrid>
    </div>
    <input type="button" value="增加" onclick="addUsers()" /> <input type="button" value="删除" onclick="delUsers()" />
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
    <asp:LinkButton ID="refreshSelf" runat="server" />
    <input type="hidden" id="hidBuiltIn" runat="server" />
    <input type="hidden" id="hidAclUsers" runat="server" />
    <input type="hidden" id="hidIsOuter" runat="server" />
  </form>
</body>
</html>
