<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysRolesSet" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>角色设置</title>
  <link rel="stylesheet" href="../css/site.css" />
  <script type="text/javascript">
    // SysRole and sysRoleUser, done or cancelled: the list as it is now.
    function setRoleAfter(ok) { location.replace('sysRolesSet.aspx'); }
    function AfterRoleUser() { location.replace('sysRolesSet.aspx'); }
  </script>
</head>
<body>
  <form id="Form1" runat="server">
    <a href="SysRole.aspx" target="dlg">新增角色</a>
    <asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="false" CellPadding="3">
      <Columns>
        <asp:BoundColumn DataField="name" HeaderText="角色名称" />
        <asp:BoundColumn DataField="desc" HeaderText="描述" />
        <asp:HyperLinkColumn Text="属性" DataNavigateUrlField="editUrl" Target="dlg" />
        <asp:HyperLinkColumn Text="用户" DataNavigateUrlField="userUrl" Target="dlg" />
      </Columns>
    </asp:DataGrid>
    <iframe id="dlg" name="dlg" src="about:blank" style="width:100%; height:480px; border:0"></iframe>
  </form>
</body>
</html>
