<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysDept" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>部门</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    function selectDept() {
      window.open('sysSelectDepts.aspx?noMulti=1&dept=' + document.getElementById('hidSuperId').value, 'pickDept', 'width=360,height=480');
    }
    // The picker's answer.
    function SetSelectDepts(ids, names) {
      document.getElementById('hidSuperId').value = ids;
      document.getElementById('txtSuperDept').value = names;
    }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <table>
      <tr><td>部门编号</td><td><input type="text" id="txtNo" runat="server" /></td></tr>
      <tr><td>部门名称</td><td><input type="text" id="txtName" runat="server" /></td></tr>
      <tr><td>上级部门</td><td><input type="text" id="txtSuperDept" runat="server" />
        <input type="button" id="btnSelectDept" runat="server" value="..." onclick="selectDept()" /></td></tr>
      <tr><td></td><td><asp:CheckBox ID="chkOrg" runat="server" Text="独立组织" /></td></tr>
    </table>
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
    <input type="hidden" id="hidSuperId" runat="server" />
    <input type="hidden" id="hidIsOuter" runat="server" />
  </form>
</body>
</html>
