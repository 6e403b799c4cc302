<%@ Page AutoEventWireup="false" Inherits="ESWeb10.sysShowTmpList" %>
<!DOCTYPE html>
<html>
<head>
  <meta charset="utf-8" />
  <title>模板</title>
  <link rel="stylesheet" href="../css/site.css" />
</head>
<body>
  <form id="Form1" runat="server">
    <asp:DataGrid ID="grd" runat="server" AutoGenerateColumns="false" CellPadding="3">
      <Columns>
        <asp:BoundColumn DataField="name" HeaderText="模板名称" />
        <asp:HyperLinkColumn Text="权限" DataNavigateUrlField="url" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
