<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysDeptAdmin" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>部门管理员</title>
  <link rel="stylesheet" href="../css/site.css" />
</head>
<body>
  <form id="Form1" runat="server">
    部门 <input type="text" id="txtName" runat="server" />
    <div id="divRoles" runat="server">
      <asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="False">
        <Columns>
          <asp:TemplateColumn><ItemTemplate> <asp:CheckBox ID="chk" runat="server" /></ItemTemplate></asp:TemplateColumn>
          <asp:TemplateColumn><ItemTemplate> <asp:Label ID="lblId" runat="server" Text='<%# Eval("id") %>' /></ItemTemplate></asp:TemplateColumn>
          <asp:BoundColumn DataField="name" HeaderText="姓名" />
          <asp:BoundColumn DataField="dept" HeaderText="部门" />
        </Columns>
      </asp:DataGrid>
    </div>
    <asp:Button ID="btnOk" runat="server" Text="确定" />
    <asp:Button ID="btnCancel" runat="server" Text="取消" />
  </form>
</body>
</html>
